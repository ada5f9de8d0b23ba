' Upgrades the database schema one version at a time, with each Sub moving the stored version from
' the current MiVersion to the next number. Every step follows the same path: it writes the old
' version prefixed with X into VERSION, logs and shows progress, and runs its DDL through
' Arregla_Sql and Datos.Sql, using a separate statement wherever SqlServer and Access differ. Only
' after that does it store the new number in both MiVersion and VERSION. Because each step derives
' its target from MiVersion, the steps must be called in ascending order. Later steps also rely on
' objects made by earlier ones, such as the ACUINM columns read by FN_INM_AMORTIZADO.
Imports Gma.QrCodeNet.Encoding
Imports Microsoft.VisualBasic.ApplicationServices
Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Adds the OBJA table, which holds one IMPOBJA amount for each AGEOBJA, ANOOBJA and MESOBJA
    ''' combination.
    ''' </summary>
    Sub Version_364_365()
        Dim Nueva_Vers As String
        Dim Siguiente As Integer
        Dim Siguiente_Txt As String
        Dim Sql As String

        ' Characters 3 to 5 of MiVersion are read as a number and raised by one, then zero-padded
        ' to three digits after the first two characters. For example, a value ending in "364"
        ' gives 365, so Nueva_Vers keeps the same two leading characters and ends in "365". A
        ' value of 999 would format as "1000" and lengthen the string.
        Siguiente = Val(Mid(MiVersion, 3, 3)) + 1
        Siguiente_Txt = Mid(MiVersion, 1, 2) & Format(Siguiente, "000")

        Nueva_Vers = Siguiente_Txt

        ' While the step runs, VER holds the old number behind an X marker, so a run that stops
        ' before the final UPDATE leaves VER matching neither the old nor the new version.
        Sql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(Sql, "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & Nueva_Vers & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Nueva_Vers & ". Espere..."
        ' The work runs on the UI thread, so DoEvents lets the status label and wait cursor
        ' repaint before the DDL starts.
        Cursor.Current = Cursors.WaitCursor : Application.DoEvents()

        ' When Iniciando7 is true, every error raised from here on is skipped and the next
        ' statement runs, so an object that already exists does not stop the step; the statements
        ' above this line are not covered. When it is false, a raised error leaves the sub before
        ' MiVersion and VER are moved on.
        If Iniciando7 Then On Error Resume Next

        ' TABLE OBJA
        Sql = "CREATE TABLE OBJA ( AGEOBJA INTEGER NOT NULL ,  ANOOBJA INTEGER NOT NULL ,  MESOBJA INTEGER NOT NULL ,  IMPOBJA DECIMAL NOT NULL )  "
        ' The table must exist before the key below can be added to it.
        Sql = Arregla_Sql(Sql)
        Datos.Sql(Sql, "", False, True)

        ' SQL Server gets a clustered primary key and Access gets a unique index of the same name
        ' over the same three columns, so a repeated AGEOBJA, ANOOBJA and MESOBJA combination is
        ' refused on either engine.
        If SqlServer Then
            Sql = "ALTER TABLE [OBJA] WITH NOCHECK ADD CONSTRAINT [I_OBJA] PRIMARY KEY CLUSTERED ([AGEOBJA],[ANOOBJA],[MESOBJA]) ON [PRIMARY]"
            Datos.Sql(Sql, "", False, True)
        Else
            Sql = "CREATE UNIQUE INDEX [I_OBJA] ON [OBJA]([AGEOBJA],[ANOOBJA],[MESOBJA])"
            Datos.Sql(Sql, "", False, True)
        End If

        ' MiVersion is moved on before VER is written, so the next step, when called, derives its
        ' own target from the new number.
        MiVersion = Nueva_Vers
        Sql = "UPDATE VERSION SET VER = '" & Nueva_Vers & "'"
        Datos.Sql(Sql, "", False, True)

        Abriendo.Text = "Nueva versión " & Nueva_Vers & " actualizada" : Application.DoEvents()

    End Sub
    Sub Version_363_364()
        Dim Nueva_Vers As String
        Dim Siguiente As Integer
        Dim Siguiente_Txt As String
        Dim Sql As String

        Siguiente = Val(Mid(MiVersion, 3, 3)) + 1
        Siguiente_Txt = Mid(MiVersion, 1, 2) & Format(Siguiente, "000")

        Nueva_Vers = Siguiente_Txt

        Sql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(Sql, "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & Nueva_Vers & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Nueva_Vers & ". Espere..."
        Cursor.Current = Cursors.WaitCursor : Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        ' On SQL Server, NOT NULL DEFAULT 0 fills the new columns with 0 for rows that already
        ' exist. On Access the two columns are added nullable, and existing rows are left without
        ' a value.
        If SqlServer Then
            Sql = "ALTER TABLE OPE ADD HOEOPE DECIMAL NOT NULL DEFAULT 0"
            Sql = Arregla_Sql(Sql)
            Datos.Sql(Sql, "", False, True)
            Sql = "ALTER TABLE OPE ADD HOFOPE DECIMAL NOT NULL DEFAULT 0"
            Sql = Arregla_Sql(Sql)
            Datos.Sql(Sql, "", False, True)
        Else
            Sql = "ALTER TABLE OPE ADD HOEOPE DECIMAL"
            Sql = Arregla_Sql(Sql)
            Datos.Sql(Sql, "", False, True)
            Sql = "ALTER TABLE OPE ADD HOFOPE DECIMAL"
            Sql = Arregla_Sql(Sql)
            Datos.Sql(Sql, "", False, True)
        End If

        MiVersion = Nueva_Vers
        Sql = "UPDATE VERSION SET VER = '" & Nueva_Vers & "'"
        Datos.Sql(Sql, "", False, True)

        Abriendo.Text = "Nueva versión " & Nueva_Vers & " actualizada" : Application.DoEvents()

    End Sub

    Sub Version_362_363()
        Dim Nueva_Vers As String
        Dim Siguiente As Integer
        Dim Siguiente_Txt As String
        Dim Sql As String

        Siguiente = Val(Mid(MiVersion, 3, 3)) + 1
        Siguiente_Txt = Mid(MiVersion, 1, 2) & Format(Siguiente, "000")

        Nueva_Vers = Siguiente_Txt

        Sql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(Sql, "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & Nueva_Vers & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Nueva_Vers & ". Espere..."
        Cursor.Current = Cursors.WaitCursor : Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        ' ARTSOPE is added as CHAR(200) on both engines, so this step needs no SqlServer branch.
        Sql = "ALTER TABLE OPE ADD ARTSOPE CHAR(200)"
        Sql = Arregla_Sql(Sql)
        Datos.Sql(Sql, "", False, True)


        MiVersion = Nueva_Vers
        Sql = "UPDATE VERSION SET VER = '" & Nueva_Vers & "'"
        Datos.Sql(Sql, "", False, True)

        Abriendo.Text = "Nueva versión " & Nueva_Vers & " actualizada" : Application.DoEvents()

    End Sub


    Sub Version_361_362()
        Dim Nueva_Vers As String
        Dim Siguiente As Integer
        Dim Siguiente_Txt As String
        Dim Sql As String

        Siguiente = Val(Mid(MiVersion, 3, 3)) + 1
        Siguiente_Txt = Mid(MiVersion, 1, 2) & Format(Siguiente, "000")

        Nueva_Vers = Siguiente_Txt

        Sql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(Sql, "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & Nueva_Vers & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Nueva_Vers & ". Espere..."
        Cursor.Current = Cursors.WaitCursor : Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        ' TROTART and TRONART get the same types, CHAR(10) and INTEGER, as TIPTRO and NUMTRO, the
        ' key columns of the TRO table created below.
        Sql = "ALTER TABLE ART ADD TROTART CHAR(10)"
        Sql = Arregla_Sql(Sql)
        Datos.Sql(Sql, "", False, True)
        Sql = "ALTER TABLE ART ADD TRONART INTEGER"
        Sql = Arregla_Sql(Sql)
        Datos.Sql(Sql, "", False, True)

        ' TRO is created with its fixed columns first, and ISNTRO and IMATRO are then added by
        ' separate ALTER statements. Under On Error Resume Next, those ALTERs still run when the
        ' CREATE fails because TRO already exists.
        Sql = "CREATE TABLE TRO ( TIPTRO CHAR(10) NOT NULL ,  NUMTRO INTEGER NOT NULL ,  DIXTRO DECIMAL NOT NULL ,  DIYTRO DECIMAL NOT NULL ,  OBSTRO MEMO ,  NUXTRO INTEGER NOT NULL ,  NUYTRO INTEGER NOT NULL ,  NUTTRO INTEGER NOT NULL ,  SEXTRO DECIMAL NOT NULL ,  SEYTRO DECIMAL NOT NULL ,  SALTRO CHAR(5) ,  FORTRO CHAR(20) )  "
        Sql = Arregla_Sql(Sql)
        Datos.Sql(Sql, "", False, True)
        Sql = "ALTER TABLE TRO ADD ISNTRO CHAR(1)"
        Sql = Arregla_Sql(Sql)
        Datos.Sql(Sql, "", False, True)
        ' The picture column takes IMAGE on SQL Server and OLEOBJECT on Access, the binary column
        ' type of each engine.
        If SqlServer Then
            Sql = "ALTER TABLE TRO ADD IMATRO IMAGE"
            Sql = Arregla_Sql(Sql)
            Datos.Sql(Sql, "", False, True)
        Else
            Sql = "ALTER TABLE TRO ADD IMATRO OLEOBJECT"
            Sql = Arregla_Sql(Sql)
            Datos.Sql(Sql, "", False, True)
        End If
        ' Each TIPTRO and NUMTRO pair may appear only once.
        If SqlServer Then
            Sql = "ALTER TABLE [TRO] WITH NOCHECK ADD CONSTRAINT [I_TRO] PRIMARY KEY CLUSTERED ([TIPTRO],[NUMTRO]) ON [PRIMARY]"
            Datos.Sql(Sql, "", False, True)
        Else
            Sql = "CREATE UNIQUE INDEX [I_TRO] ON [TRO]([TIPTRO],[NUMTRO])"
            Datos.Sql(Sql, "", False, True)
        End If


        ' The remaining columns extend existing tables; CEN and CRR get the same CHAR(20) column,
        ' and DEN and DRR the same CHAR(65) column.
        Sql = "ALTER TABLE CES ADD PTROCES CHAR(1)"
        Sql = Arregla_Sql(Sql)
        Datos.Sql(Sql, "", False, True)
        Sql = "ALTER TABLE CEN ADD SRECEN CHAR(20)"
        Sql = Arregla_Sql(Sql)
        Datos.Sql(Sql, "", False, True)
        Sql = "ALTER TABLE CRR ADD SRECRR CHAR(20)"
        Sql = Arregla_Sql(Sql)
        Datos.Sql(Sql, "", False, True)

        Sql = "ALTER TABLE DEN ADD DESDEN CHAR(65)"
        Sql = Arregla_Sql(Sql)
        Datos.Sql(Sql, "", False, True)
        Sql = "ALTER TABLE DRR ADD DESDRR CHAR(65)"
        Sql = Arregla_Sql(Sql)
        Datos.Sql(Sql, "", False, True)


        MiVersion = Nueva_Vers
        Sql = "UPDATE VERSION SET VER = '" & Nueva_Vers & "'"
        Datos.Sql(Sql, "", False, True)

        Abriendo.Text = "Nueva versión " & Nueva_Vers & " actualizada" : Application.DoEvents()

    End Sub
    Sub Version_360_361()
        Dim Nueva_Vers As String
        Dim Siguiente As Integer
        Dim Siguiente_Txt As String
        Dim Sql As String

        Siguiente = Val(Mid(MiVersion, 3, 3)) + 1
        Siguiente_Txt = Mid(MiVersion, 1, 2) & Format(Siguiente, "000")

        Nueva_Vers = Siguiente_Txt

        Sql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(Sql, "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & Nueva_Vers & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Nueva_Vers & ". Espere..."
        Cursor.Current = Cursors.WaitCursor : Application.DoEvents()

        If Iniciando7 Then On Error Resume Next
        ' Five one-character columns are added nullable on both engines, so existing FPA rows get
        ' no value in them.
        Sql = "ALTER TABLE FPA ADD PBI1FPA CHAR(1)"
        Sql = Arregla_Sql(Sql)
        Datos.Sql(Sql, "", False, True)
        Sql = "ALTER TABLE FPA ADD PBI2FPA CHAR(1)"
        Sql = Arregla_Sql(Sql)
        Datos.Sql(Sql, "", False, True)
        Sql = "ALTER TABLE FPA ADD PBI3FPA CHAR(1)"
        Sql = Arregla_Sql(Sql)
        Datos.Sql(Sql, "", False, True)
        Sql = "ALTER TABLE FPA ADD PBI4FPA CHAR(1)"
        Sql = Arregla_Sql(Sql)
        Datos.Sql(Sql, "", False, True)
        Sql = "ALTER TABLE FPA ADD PBI5FPA CHAR(1)"
        Sql = Arregla_Sql(Sql)
        Datos.Sql(Sql, "", False, True)


        MiVersion = Nueva_Vers
        Sql = "UPDATE VERSION SET VER = '" & Nueva_Vers & "'"
        Datos.Sql(Sql, "", False, True)

        Abriendo.Text = "Nueva versión " & Nueva_Vers & " actualizada" : Application.DoEvents()

    End Sub
    Sub Version_359_360()
        Dim Nueva_Vers As String
        Dim Siguiente As Integer
        Dim Siguiente_Txt As String
        Dim Sql As String

        Siguiente = Val(Mid(MiVersion, 3, 3)) + 1
        Siguiente_Txt = Mid(MiVersion, 1, 2) & Format(Siguiente, "000")

        Nueva_Vers = Siguiente_Txt

        Sql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(Sql, "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & Nueva_Vers & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Nueva_Vers & ". Espere..."
        Cursor.Current = Cursors.WaitCursor : Application.DoEvents()

        If Iniciando7 Then On Error Resume Next


        ' Only SQL Server gets FN_MARGEN; on Access this step only moves the version number on.
        If SqlServer Then
            Dim Objeto As String = "FN_MARGEN"

            ' CREATE FUNCTION fails when the name already exists, so any earlier FN_MARGEN is
            ' dropped first, which lets the step run again.
            Sql = "IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & Objeto & "' AND TYPE = 'FN') DROP FUNCTION " & Objeto
            Datos.Sql(Sql, "", False, True)
            ' A margin of 0 or 999.99 is replaced by FN_PAR('MG'+@QUE_MARGEN), and if that is also
            ' 0 then @PVP is returned unchanged. A margin under 999 gives cost plus that percent;
            ' 999.11 takes @PRECIO_PROV, 999.12 takes @COSTE, and any other value of 999 or more
            ' keeps @PVP. When FN_PAR('IVM') is 'S', the result is multiplied by 1 plus the rate
            ' IV1, IV2 or IV3 chosen by @TIVA, and it is then rounded to FN_PAR('DEC') decimals.
            Sql = "CREATE FUNCTION " & Objeto & "(@QUE_MARGEN VARCHAR(1), @MARGEN DECIMAL(16,9), @COSTE DECIMAL(16,9), @PRECIO_PROV DECIMAL(16,9), @TIVA VARCHAR(1), @PVP DECIMAL(16,9), @PRO INTEGER) " &
                  "RETURNS DECIMAL(16,9) " &
                  "AS " &
                  " BEGIN " &
                  " DECLARE @RESULT DECIMAL(16,9), @MARGEN_ADIC DECIMAL(16,9), @DEC INT " &
                  "SELECT @DEC = CAST(DBO.FN_PAR('DEC') AS INT) " &
                  " IF @MARGEN = 0 OR @MARGEN = 999.99 " &
                  " BEGIN " &
                  "    SET @MARGEN = DBO.FN_PAR('MG'+@QUE_MARGEN) " &
                  "    IF @MARGEN = 0 " &
                  "       RETURN @PVP " &
                  " END " &
                  "   SELECT @RESULT = @PVP " &
                  "SET @MARGEN_ADIC = 1 " &
                  "IF DBO.FN_PAR('IVM') = 'S' " &
                  " BEGIN " &
                  " /* HAGO ESTE ROLLO PORQUE LA CONVERSIÓN IMPLÍCITA DEL DBO.FN_PAR('IV1') A NÚMERO SÓLO FUNCIONA DE ESTA FORMA */ " &
                  "   IF @TIVA = '1' " &
                  "     BEGIN " &
                  "        SET @MARGEN_ADIC = DBO.FN_PAR('IV1') " &
                  "      SET @MARGEN_ADIC = 1 + (@MARGEN_ADIC / 100) " &
                  "   END " &
                  "     IF @TIVA = '2' " &
                  "     BEGIN " &
                  "        SET @MARGEN_ADIC = DBO.FN_PAR('IV2') " &
                  "      SET @MARGEN_ADIC = 1 + (@MARGEN_ADIC / 100) " &
                  "   END " &
                  "     IF @TIVA = '3' " &
                  "     BEGIN " &
                  "        SET @MARGEN_ADIC = DBO.FN_PAR('IV3') " &
                  "      SET @MARGEN_ADIC = 1 + (@MARGEN_ADIC / 100) " &
                  "   END " &
                  "  END " &
                  "   IF @MARGEN < 999 " &
                  " BEGIN " &
                  "   SET @RESULT = @COSTE * ( 1 + (@MARGEN / 100)) " &
                  "END " &
                  " ELSE " &
                  "BEGIN " &
                  "    IF @MARGEN = 999.11 SET @RESULT = @PRECIO_PROV " &
                  "    IF @MARGEN = 999.12 SET @RESULT = @COSTE " &
                  " END " &
                  "   SET @RESULT = @RESULT * @MARGEN_ADIC " &
                  "   SET @RESULT = ROUND(@RESULT,@DEC) " &
                  "  RETURN @RESULT " &
                  "END " &
                  " "

            ' Take @COSTE 10, @MARGEN 25, IVM 'S', @TIVA '1', IV1 21 and DEC 2: 10 * 1.25 = 12.5,
            ' then 12.5 * 1.21 = 15.125, which rounds to 15.13. A @TIVA other than 1, 2 or 3
            ' leaves the multiplier at 1.
            Datos.Sql(Sql, "", False, True)

        End If

        MiVersion = Nueva_Vers
        Sql = "UPDATE VERSION SET VER = '" & Nueva_Vers & "'"
        Datos.Sql(Sql, "", False, True)

        Abriendo.Text = "Nueva versión " & Nueva_Vers & " actualizada" : Application.DoEvents()

    End Sub
    Sub Version_358_359()
        Dim Nueva_Vers As String
        Dim Siguiente As Integer
        Dim Siguiente_Txt As String
        Dim Sql As String

        Siguiente = Val(Mid(MiVersion, 3, 3)) + 1
        Siguiente_Txt = Mid(MiVersion, 1, 2) & Format(Siguiente, "000")

        Nueva_Vers = Siguiente_Txt

        Sql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(Sql, "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & Nueva_Vers & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Nueva_Vers & ". Espere..."
        Cursor.Current = Cursors.WaitCursor : Application.DoEvents()

        If Iniciando7 Then On Error Resume Next


        ' All three INM functions are SQL Server only, and each is dropped if present before being
        ' created again.
        If SqlServer Then
            Dim Objeto As String = "FN_INM_DOTACIONES"

            Sql = "IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & Objeto & "' AND TYPE = 'FN') DROP FUNCTION " & Objeto
            Datos.Sql(Sql, "", False, True)

            ' Sums IMPINM_1 through IMPINM_50 for the INM row whose CODINM equals @COD. If no row
            ' matches, @VALOR stays NULL and NULL is returned, and in T-SQL a single NULL column
            ' also makes the whole sum NULL.
            Sql = "CREATE FUNCTION " & Objeto & " (@COD VARCHAR(15)) RETURNS DECIMAL(16,2) " &
                " AS " &
                "  BEGIN " &
                "  DECLARE @VALOR DECIMAL(16,2) " &
                "SELECT @VALOR = IMPINM_1+IMPINM_2+IMPINM_3+IMPINM_4+IMPINM_5+IMPINM_6+IMPINM_7+IMPINM_8+IMPINM_9+IMPINM_10 " &
                "+IMPINM_11+IMPINM_12+IMPINM_13+IMPINM_14+IMPINM_15+IMPINM_16+IMPINM_17+IMPINM_18+IMPINM_19+IMPINM_20 " &
                "+IMPINM_21+IMPINM_22+IMPINM_23+IMPINM_24+IMPINM_25+IMPINM_26+IMPINM_27+IMPINM_28+IMPINM_29+IMPINM_30 " &
                "+IMPINM_31+IMPINM_32+IMPINM_33+IMPINM_34+IMPINM_35+IMPINM_36+IMPINM_37+IMPINM_38+IMPINM_39+IMPINM_40 " &
                "+IMPINM_41+IMPINM_42+IMPINM_43+IMPINM_44+IMPINM_45+IMPINM_46+IMPINM_47+IMPINM_48+IMPINM_49+IMPINM_50 " &
                "FROM INM WHERE CODINM = @COD " &
                "RETURN @VALOR " &
                "END "

            Datos.Sql(Sql, "", False, True)
            Objeto = "FN_INM_VALOR"
            Sql = "IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & Objeto & "' AND TYPE = 'FN') DROP FUNCTION " & Objeto
            Datos.Sql(Sql, "", False, True)
            ' Adds COSINM to the total of IMPHINM over the HINM rows with the same code. ISNULL
            ' turns the case of no HINM rows into 0, so an asset without variations returns its
            ' COSINM; for example, COSINM 1000 with HINM rows of 200 and -50 gives 1150.
            Sql = "CREATE FUNCTION " & Objeto & " (@COD VARCHAR(15)) RETURNS DECIMAL(16,2) " &
                " AS " &
                "  BEGIN " &
                "  DECLARE @VALOR DECIMAL(16,2), @VARIACIONES DECIMAL(16,2) " &
                "SELECT @VALOR = COSINM FROM INM WHERE CODINM = @COD " &
                "SELECT @VARIACIONES = ISNULL(SUM(IMPHINM),0) FROM HINM WHERE CODHINM = @COD " &
                "SET @VALOR = @VALOR + @VARIACIONES " &
                "RETURN @VALOR END "
            Datos.Sql(Sql, "", False, True)

            Objeto = "FN_INM_AMORTIZADO"
            Sql = "IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & Objeto & "' AND TYPE = 'FN') DROP FUNCTION " & Objeto
            Datos.Sql(Sql, "", False, True)

            ' Returns the same sum as FN_INM_DOTACIONES plus ACUINM_0 through ACUINM_50. Those
            ' columns are added by Version_357_358, which must have run before this function can
            ' be created.
            Sql = "CREATE FUNCTION " & Objeto & " (@COD VARCHAR(15)) RETURNS DECIMAL(16,2) " &
                " AS " &
                "  BEGIN " &
                "  DECLARE @VALOR DECIMAL(16,2) " &
                "SELECT @VALOR = IMPINM_1+IMPINM_2+IMPINM_3+IMPINM_4+IMPINM_5+IMPINM_6+IMPINM_7+IMPINM_8+IMPINM_9+IMPINM_10 " &
                "+IMPINM_11+IMPINM_12+IMPINM_13+IMPINM_14+IMPINM_15+IMPINM_16+IMPINM_17+IMPINM_18+IMPINM_19+IMPINM_20 " &
                "+IMPINM_21+IMPINM_22+IMPINM_23+IMPINM_24+IMPINM_25+IMPINM_26+IMPINM_27+IMPINM_28+IMPINM_29+IMPINM_30 " &
                "+IMPINM_31+IMPINM_32+IMPINM_33+IMPINM_34+IMPINM_35+IMPINM_36+IMPINM_37+IMPINM_38+IMPINM_39+IMPINM_40 " &
                "+IMPINM_41+IMPINM_42+IMPINM_43+IMPINM_44+IMPINM_45+IMPINM_46+IMPINM_47+IMPINM_48+IMPINM_49+IMPINM_50 " &
                "+ACUINM_0 " &
                "+ACUINM_1+ACUINM_2+ACUINM_3+ACUINM_4+ACUINM_5+ACUINM_6+ACUINM_7+ACUINM_8+ACUINM_9+ACUINM_10 " &
                "+ACUINM_11+ACUINM_12+ACUINM_13+ACUINM_14+ACUINM_15+ACUINM_16+ACUINM_17+ACUINM_18+ACUINM_19+ACUINM_20 " &
                "+ACUINM_21+ACUINM_22+ACUINM_23+ACUINM_24+ACUINM_25+ACUINM_26+ACUINM_27+ACUINM_28+ACUINM_29+ACUINM_30 " &
                "+ACUINM_31+ACUINM_32+ACUINM_33+ACUINM_34+ACUINM_35+ACUINM_36+ACUINM_37+ACUINM_38+ACUINM_39+ACUINM_40 " &
                "+ACUINM_41+ACUINM_42+ACUINM_43+ACUINM_44+ACUINM_45+ACUINM_46+ACUINM_47+ACUINM_48+ACUINM_49+ACUINM_50 " &
                "FROM INM WHERE CODINM = @COD " &
                "RETURN @VALOR " &
                "END "

            Datos.Sql(Sql, "", False, True)

        End If

        MiVersion = Nueva_Vers
        Sql = "UPDATE VERSION SET VER = '" & Nueva_Vers & "'"
        Datos.Sql(Sql, "", False, True)

        Abriendo.Text = "Nueva versión " & Nueva_Vers & " actualizada" : Application.DoEvents()

    End Sub

    Sub Version_357_358()
        Dim Nueva_Vers As String
        Dim Siguiente As Integer
        Dim Siguiente_Txt As String
        Dim Sql As String

        Dim I As Integer

        Siguiente = Val(Mid(MiVersion, 3, 3)) + 1
        Siguiente_Txt = Mid(MiVersion, 1, 2) & Format(Siguiente, "000")

        Nueva_Vers = Siguiente_Txt

        Sql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(Sql, "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & Nueva_Vers & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Nueva_Vers & ". Espere..."
        Cursor.Current = Cursors.WaitCursor : Application.DoEvents()

        If Iniciando7 Then On Error Resume Next
        ' 0 To 50 is inclusive, giving 51 columns from ACUINM_0 to ACUINM_50. On SQL Server the
        ' default fills existing rows with 0; on Access the columns are nullable and existing rows
        ' are set to 0 after each column is added.
        For I = 0 To 50
            If SqlServer Then
                Sql = "ALTER TABLE INM ADD ACUINM_" & I & " DECIMAL NOT NULL DEFAULT 0"
                Sql = Arregla_Sql(Sql)
                Datos.Sql(Sql, "", False, True)
            Else
                Sql = "ALTER TABLE INM ADD ACUINM_" & I & " DECIMAL"
                Sql = Arregla_Sql(Sql)
                Datos.Sql(Sql, "", False, True)
                Sql = "UPDATE INM SET ACUINM_" & I & " = 0"
                Datos.Sql(Sql, "", False, True)
            End If

        Next

        ' On SQL Server ACUINM_0 is NOT NULL, so NULLs in IMPINM_0 are turned into 0 first. Copying
        ' a NULL would make the next UPDATE fail.
        Sql = "UPDATE INM SET IMPINM_0 = 0 WHERE IMPINM_0 IS NULL"
        Datos.Sql(Sql, "", False, True)

        ' Copies the old column into ACUINM_0 before IMPINM_0 is dropped below; reversing the
        ' order would lose those values.
        Sql = "UPDATE INM SET ACUINM_0 = IMPINM_0"
        Datos.Sql(Sql, "", False, True)

        If SqlServer Then
            ' SQL Server will not drop a column while a constraint such as a default still refers
            ' to it, so the constraint is looked up by parent table INM and a name matching
            ' %IMPINM_0%, where _ matches any one character. Only the first row found is dropped,
            ' and no row means there is nothing to drop.
            Sql = "SELECT NAME FROM SYSOBJECTS WHERE PARENT_OBJ = OBJECT_ID('INM') AND NAME LIKE '%IMPINM_0%'"
            Dim Sel_Constraint As DataSet = Sel(Sql, "", "", False, False, "", "", False)
            If Sel_Constraint.Tables(0).Rows.Count > 0 Then
                Sql = "ALTER TABLE INM DROP CONSTRAINT " & Sel_Constraint.Tables(0).Rows(0).Item(0)
                Datos.Sql(Sql, "", False, True)

            End If

        End If

        ' Runs on both engines; on SQL Server it comes after the constraint drop above, which
        ' would otherwise block it.
        Sql = "ALTER TABLE INM DROP COLUMN IMPINM_0"
        Sql = Arregla_Sql(Sql)
        Datos.Sql(Sql, "", False, True)

        ' From here the INM amounts start at IMPINM_1, with the former IMPINM_0 values kept in
        ' ACUINM_0.
        MiVersion = Nueva_Vers
        Sql = "UPDATE VERSION SET VER = '" & Nueva_Vers & "'"
        Datos.Sql(Sql, "", False, True)

        Abriendo.Text = "Nueva versión " & Nueva_Vers & " actualizada" : Application.DoEvents()

    End Sub
End Class
