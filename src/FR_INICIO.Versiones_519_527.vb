' Schema upgrade steps, each raising the database version stored in the VERSION table by one.
' Every step follows the same frame: it derives the next version from MiVersion, marks the VERSION
' row with an X before the old version, and runs its DDL and data statements through Sql. It then
' stores the new version and copies it into MiVersion, so a following step counts on from there.
' Progress appears in the Abriendo label and is logged through Depura. No step checks that
' MiVersion matches the versions in its own name; each one just adds one to whatever MiVersion
' holds.
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Math
Imports System.Management

Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

#Region "actualiza las versiones"
    Sub Version_526_527()
        ' SE CREA LA TABLA MAQINM Y SE PASAN LOS VALORES DE MATERIAL Y GAS DE MAQ
        Dim NEWVER As String
        ' Characters 3 to 5 of MiVersion hold the number, so for "xx526" V becomes 527. Val
        ' returns 0 for text that is not a number, and V would then be 1.
        Dim V As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        ' Keeps the first two characters and pads the number to three digits, giving "xx527". From
        ' 999 the result would be "xx1000", one character longer than before.
        NEWVER = Mid(MiVersion, 1, 2) + Format(V, "000")
        ' Stores the old version with an X prefix before any schema change. Only the final UPDATE
        ' replaces it, so a step that stops partway leaves the X mark in VERSION.
        Dim sqlin = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Sql(sqlin)
        Depura("Actualizando versión " & MiVersion & " a " & NEWVER & "(" & Glo_Catalogo & ")")
        Me.Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NEWVER & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        ' DoEvents lets the label and cursor repaint before the long statements hold the UI
        ' thread.
        System.Windows.Forms.Application.DoEvents()
        ' With Iniciando7 set, any statement below that fails is skipped and the next one runs, so
        ' an existing table, column or index does not stop the step. Without it, an error raised
        ' in this method leaves it before the new version is written.
        If Iniciando7 Then On Error Resume Next
        sqlin = "CREATE TABLE MAQINM ( " _
                & "MAQMAQINM INT NOT NULL , " _
                & " LINMAQINM INT NOT NULL , " _
                & " INMMAQINM CHAR(10) , " _
                & " GASMAQINM CHAR(10) ) " _
                & " "
        ' LINMAQINM holds the slot line number. Together with the machine code it forms the key
        ' created next.
        Sql(Arregla_Sql(sqlin))
        ' On SQL Server the pair becomes a clustered primary key, and other databases get a unique
        ' index on the same two columns. Either way, one machine cannot hold two rows with the
        ' same line number.
        If SqlServer Then
            sqlin = "ALTER TABLE [MAQINM] WITH NOCHECK ADD " _
                    & "CONSTRAINT [I_MAQINM] PRIMARY KEY CLUSTERED " _
                    & "([MAQMAQINM],[LINMAQINM]) ON [PRIMARY]"
            Sql(sqlin)
        Else
            sqlin = "CREATE UNIQUE INDEX [I_MAQINM] ON [MAQINM]([MAQMAQINM],[LINMAQINM])"
            Sql(sqlin)
        End If

        If SqlServer Then
            ' Each old pair of columns becomes one row, with line numbers 10 to 60 for slots 1 to
            ' 6. A slot is copied only when at least one of its two values is not empty. ISNULL is
            ' SQL Server syntax, so other databases use IS NOT NULL tests instead.
            sqlin = "INSERT INTO MAQINM SELECT CODMAQ, 10, INMMAQ, GASMAQ FROM MAQ WHERE ISNULL(INMMAQ,'') <> '' OR ISNULL(GASMAQ,'') <> ''"
            ' A key collision, for example with rows left by an earlier partial run, makes the
            ' whole INSERT fail, not just the clashing row.
            Sql(sqlin)
            sqlin = "INSERT INTO MAQINM SELECT CODMAQ, 20, IN2MAQ, GA2MAQ FROM MAQ WHERE ISNULL(IN2MAQ,'') <> '' OR ISNULL(GA2MAQ,'') <> ''"
            Sql(sqlin)
            sqlin = "INSERT INTO MAQINM SELECT CODMAQ, 30, IN3MAQ, GA3MAQ FROM MAQ WHERE ISNULL(IN3MAQ,'') <> '' OR ISNULL(GA3MAQ,'') <> ''"
            Sql(sqlin)
            sqlin = "INSERT INTO MAQINM SELECT CODMAQ, 40, IN4MAQ, GA4MAQ FROM MAQ WHERE ISNULL(IN4MAQ,'') <> '' OR ISNULL(GA4MAQ,'') <> ''"
            Sql(sqlin)
            sqlin = "INSERT INTO MAQINM SELECT CODMAQ, 50, IN5MAQ, GA5MAQ FROM MAQ WHERE ISNULL(IN5MAQ,'') <> '' OR ISNULL(GA5MAQ,'') <> ''"
            Sql(sqlin)
            sqlin = "INSERT INTO MAQINM SELECT CODMAQ, 60, IN6MAQ, GA6MAQ FROM MAQ WHERE ISNULL(IN6MAQ,'') <> '' OR ISNULL(GA6MAQ,'') <> ''"
            Sql(sqlin)
        Else
            sqlin = "INSERT INTO MAQINM SELECT CODMAQ, 10, INMMAQ, GASMAQ FROM MAQ WHERE (INMMAQ IS NOT NULL AND INMMAQ <> '') OR (GASMAQ IS NOT NULL AND GASMAQ <> '')"
            Sql(sqlin)
            sqlin = "INSERT INTO MAQINM SELECT CODMAQ, 20, IN2MAQ, GA2MAQ FROM MAQ WHERE (IN2MAQ IS NOT NULL AND IN2MAQ <> '') OR (GA2MAQ IS NOT NULL AND GA2MAQ <> '')"
            Sql(sqlin)
            sqlin = "INSERT INTO MAQINM SELECT CODMAQ, 30, IN3MAQ, GA3MAQ FROM MAQ WHERE (IN3MAQ IS NOT NULL AND IN3MAQ <> '') OR (GA3MAQ IS NOT NULL AND GA3MAQ <> '')"
            Sql(sqlin)
            sqlin = "INSERT INTO MAQINM SELECT CODMAQ, 40, IN4MAQ, GA4MAQ FROM MAQ WHERE (IN4MAQ IS NOT NULL AND IN4MAQ <> '') OR (GA4MAQ IS NOT NULL AND GA4MAQ <> '')"
            Sql(sqlin)
            sqlin = "INSERT INTO MAQINM SELECT CODMAQ, 50, IN5MAQ, GA5MAQ FROM MAQ WHERE (IN5MAQ IS NOT NULL AND IN5MAQ <> '') OR (GA5MAQ IS NOT NULL AND GA5MAQ <> '')"
            Sql(sqlin)
            sqlin = "INSERT INTO MAQINM SELECT CODMAQ, 60, IN6MAQ, GA6MAQ FROM MAQ WHERE (IN6MAQ IS NOT NULL AND IN6MAQ <> '') OR (GA6MAQ IS NOT NULL AND GA6MAQ <> '')"
            Sql(sqlin)
        End If

        ' The drops must stay after the copy above, or the machine data is lost. This holds on
        ' every database.
        sqlin = "ALTER TABLE MAQ DROP COLUMN INMMAQ"
        Sql(sqlin)

        sqlin = "ALTER TABLE MAQ DROP COLUMN GASMAQ"
        Sql(sqlin)

        sqlin = "ALTER TABLE MAQ DROP COLUMN IN2MAQ"
        Sql(sqlin)

        sqlin = "ALTER TABLE MAQ DROP COLUMN GA2MAQ"
        Sql(sqlin)

        sqlin = "ALTER TABLE MAQ DROP COLUMN IN3MAQ"
        Sql(sqlin)

        sqlin = "ALTER TABLE MAQ DROP COLUMN GA3MAQ"
        Sql(sqlin)

        sqlin = "ALTER TABLE MAQ DROP COLUMN IN4MAQ"
        Sql(sqlin)

        sqlin = "ALTER TABLE MAQ DROP COLUMN GA4MAQ"
        Sql(sqlin)

        sqlin = "ALTER TABLE MAQ DROP COLUMN IN5MAQ"
        Sql(sqlin)

        sqlin = "ALTER TABLE MAQ DROP COLUMN GA5MAQ"
        Sql(sqlin)

        sqlin = "ALTER TABLE MAQ DROP COLUMN IN6MAQ"
        Sql(sqlin)

        sqlin = "ALTER TABLE MAQ DROP COLUMN GA6MAQ"
        Sql(sqlin)


        ' MiVersion changes in memory first, and the next step computes its own increment from
        ' this value.
        MiVersion = NEWVER
        sqlin = "UPDATE VERSION SET VER = '" & NEWVER & "'"
        Sql(sqlin)
        Me.Abriendo.Text = "Nueva versión " & NEWVER & " actualizada"
        System.Windows.Forms.Application.DoEvents()
    End Sub
    Sub Version_525_526()
        ' NUEVOS CAMPOS EN OPE para Cancelaciones
        Dim NEWVER As String
        Dim V As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        NEWVER = Mid(MiVersion, 1, 2) + Format(V, "000")
        Dim sqlin = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Sql(sqlin)
        Depura("Actualizando versión " & MiVersion & " a " & NEWVER & "(" & Glo_Catalogo & ")")
        Me.Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NEWVER & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()
        If Iniciando7 Then On Error Resume Next
        ' Each OPE column is added by its own statement. When errors are skipped, a column that
        ' already exists is passed over without losing the remaining additions.
        sqlin = "ALTER TABLE OPE ADD TRLOPE CHAR(1)"
        Sql(Arregla_Sql(sqlin))

        sqlin = "ALTER TABLE OPE ADD TRMOPE CHAR(1)"
        Sql(Arregla_Sql(sqlin))

        sqlin = "ALTER TABLE OPE ADD TRXOPE CHAR(1)"
        Sql(Arregla_Sql(sqlin))

        sqlin = "ALTER TABLE OPE ADD TRJOPE CHAR(1)"
        Sql(Arregla_Sql(sqlin))

        sqlin = "ALTER TABLE OPE ADD TRVOPE CHAR(1)"
        Sql(Arregla_Sql(sqlin))

        sqlin = "ALTER TABLE OPE ADD TRSOPE CHAR(1)"
        Sql(Arregla_Sql(sqlin))

        sqlin = "ALTER TABLE OPE ADD TRDOPE CHAR(1)"
        Sql(Arregla_Sql(sqlin))

        ' Date and decimal columns go through Arregla_Sql like the character ones, so every
        ' database receives whatever form that routine produces.
        sqlin = "ALTER TABLE OPE ADD FEC1IOPE DATE"
        Sql(Arregla_Sql(sqlin))

        sqlin = "ALTER TABLE OPE ADD T1IOPE DECIMAL"
        Sql(Arregla_Sql(sqlin))

        sqlin = "ALTER TABLE OPE ADD T1FOPE DECIMAL"
        Sql(Arregla_Sql(sqlin))

        sqlin = "ALTER TABLE OPE ADD T2IOPE DECIMAL"
        Sql(Arregla_Sql(sqlin))

        sqlin = "ALTER TABLE OPE ADD T2FOPE DECIMAL"
        Sql(Arregla_Sql(sqlin))

        sqlin = "ALTER TABLE OPE ADD TRFIOPE CHAR(1)"
        Sql(Arregla_Sql(sqlin))

        sqlin = "ALTER TABLE OPE ADD FECFIOPE DATE"
        Sql(Arregla_Sql(sqlin))

        sqlin = "ALTER TABLE OPE ADD TURCOPE CHAR(1)"
        Sql(Arregla_Sql(sqlin))

        sqlin = "ALTER TABLE OPE ADD CCOOPE CHAR(5)"
        Sql(Arregla_Sql(sqlin))

        sqlin = "ALTER TABLE OPE ADD FASOPE CHAR(4)"
        Sql(Arregla_Sql(sqlin))

        MiVersion = NEWVER
        sqlin = "UPDATE VERSION SET VER = '" & NEWVER & "'"
        Sql(sqlin)
        Me.Abriendo.Text = "Nueva versión " & NEWVER & " actualizada"
        System.Windows.Forms.Application.DoEvents()
    End Sub
    Sub Version_524_525()
        'Cambiamos longitud de eMails en todas las tablas
        Dim NEWVER As String
        Dim V As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        NEWVER = Mid(MiVersion, 1, 2) + Format(V, "000")
        Dim sqlin = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Sql(sqlin)
        Depura("Actualizando versión " & MiVersion & " a " & NEWVER & "(" & Glo_Catalogo & ")")
        Me.Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NEWVER & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()
        If Iniciando7 Then On Error Resume Next
        ' Widens the four e-mail columns in place. Existing values are kept because the new length
        ' only grows the column.
        sqlin = "ALTER TABLE CLI ALTER COLUMN EMACLI VARCHAR(150)"
        Sql(Arregla_Sql(sqlin))

        sqlin = "ALTER TABLE PRO ALTER COLUMN EMAPRO VARCHAR(150)"
        Sql(Arregla_Sql(sqlin))

        sqlin = "ALTER TABLE DIE ALTER COLUMN EMADIE VARCHAR(150)"
        Sql(Arregla_Sql(sqlin))

        sqlin = "ALTER TABLE DIP ALTER COLUMN EMADIP VARCHAR(150)"
        Sql(Arregla_Sql(sqlin))

        ' ok becomes False only when table substitution is on and Se_Sustituye_Tabla answers True
        ' for ART. In that case the three ART columns are not added here.
        Dim ok As Boolean = True
        If Haz_Susti_Tablas Then
            If Se_Sustituye_Tabla("ART") Then
                ok = False
            End If
        End If
        If ok Then
            sqlin = "ALTER TABLE ART ADD AGRSNART CHAR(1)"
            Sql(Arregla_Sql(sqlin))

            sqlin = "ALTER TABLE ART ADD AGRMART CHAR(1)"
            Sql(Arregla_Sql(sqlin))

            sqlin = "ALTER TABLE ART ADD AGRVART CHAR(1)"
            Sql(Arregla_Sql(sqlin))
        End If

        ' Added for every database after the ART block, whatever ok holds.
        sqlin = "ALTER TABLE BCO ADD AVIBCO MEMO"
        Sql(Arregla_Sql(sqlin))

        If SqlServer Then
            ' Chr(39) is a single quote, so this builds OBJECT_ID('FK_DES_CES','F'). The foreign
            ' key is dropped only when it exists, so the statement succeeds on databases with or
            ' without it. Other databases skip it entirely.
            sqlin = "IF OBJECT_ID(" & Chr(39) & "FK_DES_CES" & Chr(39) & "," & Chr(39) & "F" & Chr(39) & ") IS NOT NULL ALTER TABLE DES DROP CONSTRAINT FK_DES_CES"
            Sql(sqlin)
        End If

        MiVersion = NEWVER
        sqlin = "UPDATE VERSION SET VER = '" & NEWVER & "'"
        Sql(sqlin)
        Me.Abriendo.Text = "Nueva versión " & NEWVER & " actualizada"
        System.Windows.Forms.Application.DoEvents()
    End Sub
    Sub Version_523_524()
        'NUEVO FORMATO EN PARTICIONES
        Dim NEWVER As String
        Dim V As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        NEWVER = Mid(MiVersion, 1, 2) + Format(V, "000")
        Dim sqlin = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Sql(sqlin)
        Depura("Actualizando versión " & MiVersion & " a " & NEWVER & "(" & Glo_Catalogo & ")")
        Me.Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NEWVER & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()
        If Iniciando7 Then On Error Resume Next
        ' New CPAR and DPAR columns start out NULL on existing rows.
        sqlin = "ALTER TABLE CPAR ADD MODCPAR CHAR(1)"
        Sql(Arregla_Sql(sqlin))

        sqlin = "ALTER TABLE DPAR ADD TUODPAR CHAR(1)"
        Sql(Arregla_Sql(sqlin))

        ' Drops the ARRDHO column that Version_521_522 added to DPAR and adds ARRDPAR of the same
        ' size in its place. Values held in ARRDHO are not copied across.
        sqlin = "ALTER TABLE DPAR DROP COLUMN ARRDHO"
        Sql(Arregla_Sql(sqlin))

        sqlin = "ALTER TABLE DPAR ADD ARRDPAR CHAR(25)"
        Sql(Arregla_Sql(sqlin))

        sqlin = "ALTER TABLE CPAR ADD TXTCPAR VARCHAR(65)"
        Sql(Arregla_Sql(sqlin))

        ' SQL Server fixes the column list of a SELECT * view when the view is created. Dropping
        ' and recreating the views makes them take in columns added since, such as the CPAR and
        ' DPAR ones above.
        If SqlServer Then
            Dim vi As String
            vi = "VI_CPAR_DPAR"
            ' Type 'V' limits the SYSOBJECTS check to views. The drop runs only when such a view
            ' exists, so the CREATE VIEW that follows does not fail on a name already in use.
            sqlin = "IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & vi & "' AND TYPE = 'V') DROP VIEW " & vi & " "
            Sql(sqlin)
            sqlin = "CREATE VIEW " & vi & " AS SELECT * FROM CPAR INNER JOIN DPAR ON CPAR.NUMCPAR = DPAR.NUMDPAR "
            Sql(sqlin)

            vi = "VI_CHO_DHO"
            sqlin = "IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & vi & "' AND TYPE = 'V') DROP VIEW " & vi & " "
            Sql(sqlin)
            ' Joins header and detail on CHO.NUMCHO = DHO.CHODHO. CES and DES below are joined on
            ' their article columns instead.
            sqlin = "CREATE VIEW " & vi & " AS SELECT * FROM CHO INNER JOIN DHO ON CHO.NUMCHO = DHO.CHODHO "
            Sql(sqlin)

            vi = "VI_CES_DES"
            sqlin = "IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & vi & "' AND TYPE = 'V') DROP VIEW " & vi & " "
            Sql(sqlin)
            sqlin = "CREATE VIEW " & vi & " AS SELECT * FROM CES INNER JOIN DES ON CES.ARTCES = DES.ARTDES "
            Sql(sqlin)
        End If

        MiVersion = NEWVER
        sqlin = "UPDATE VERSION SET VER = '" & NEWVER & "'"
        Sql(sqlin)
        Me.Abriendo.Text = "Nueva versión " & NEWVER & " actualizada"
        System.Windows.Forms.Application.DoEvents()
    End Sub
    Sub Version_522_523()
        'campo de cliente en maquinas
        Dim NEWVER As String
        Dim V As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        NEWVER = Mid(MiVersion, 1, 2) + Format(V, "000")
        Dim sqlin = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Sql(sqlin)
        Depura("Actualizando versión " & MiVersion & " a " & NEWVER & "(" & Glo_Catalogo & ")")
        Me.Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NEWVER & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()
        If Iniciando7 Then On Error Resume Next
        ' Both machine columns allow up to 15 characters and stay NULL on machines that already
        ' exist.
        sqlin = "ALTER TABLE MAQ ADD ARTCLIMAQ VARCHAR(15)"
        Sql(Arregla_Sql(sqlin))

        sqlin = "ALTER TABLE MAQ ADD ARTPROMAQ VARCHAR(15)"
        Sql(Arregla_Sql(sqlin))

        MiVersion = NEWVER
        sqlin = "UPDATE VERSION SET VER = '" & NEWVER & "'"
        Sql(sqlin)
        Me.Abriendo.Text = "Nueva versión " & NEWVER & " actualizada"
        System.Windows.Forms.Application.DoEvents()
    End Sub
    Sub Version_521_522()
        'PREDETERMINADO en lineas de compras
        Dim NEWVER As String
        Dim V As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        NEWVER = Mid(MiVersion, 1, 2) + Format(V, "000")
        Dim sqlin = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Sql(sqlin)
        Depura("Actualizando versión " & MiVersion & " a " & NEWVER & "(" & Glo_Catalogo & ")")
        Me.Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NEWVER & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()
        If Iniciando7 Then On Error Resume Next
        ' Only SQL Server gets DEFAULT 0. There, as elsewhere, rows that already exist get NULL in
        ' the new nullable column, and the default fills only rows inserted later.
        If SqlServer Then
            sqlin = "ALTER TABLE DPAR ADD PREDPAR DECIMAL DEFAULT 0"
            Sql(Arregla_Sql(sqlin))
        Else
            sqlin = "ALTER TABLE DPAR ADD PREDPAR DECIMAL"
            Sql(Arregla_Sql(sqlin))
        End If

        ' The remaining DPAR columns are added the same way on every database.
        sqlin = "ALTER TABLE DPAR ADD DOCCFADPAR CHAR(3)"
        Sql(Arregla_Sql(sqlin))

        sqlin = "ALTER TABLE DPAR ADD TIPCFADPAR CHAR(1)"
        Sql(Arregla_Sql(sqlin))

        sqlin = "ALTER TABLE DPAR ADD NUMCFADPAR INTEGER"
        Sql(Arregla_Sql(sqlin))

        sqlin = "ALTER TABLE DPAR ADD CPTDPAR CHAR(30)"
        Sql(Arregla_Sql(sqlin))

        ' Version_523_524 drops this column again and replaces it with ARRDPAR.
        sqlin = "ALTER TABLE DPAR ADD ARRDHO CHAR(25)"
        Sql(Arregla_Sql(sqlin))

        MiVersion = NEWVER
        sqlin = "UPDATE VERSION SET VER = '" & NEWVER & "'"
        Sql(sqlin)
        Me.Abriendo.Text = "Nueva versión " & NEWVER & " actualizada"
        System.Windows.Forms.Application.DoEvents()
    End Sub
    Sub Version_520_521()
        'Se rehace la tabla del plan contable en Etiquetas, Riesgos, Detalles y Efectos
        Dim NEWVER As String
        Dim V As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        NEWVER = Mid(MiVersion, 1, 2) + Format(V, "000")
        Dim sqlin = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Sql(sqlin)
        Depura("Actualizando versión " & MiVersion & " a " & NEWVER & "(" & Glo_Catalogo & ")")
        Me.Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NEWVER & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        ' MsgBox is modal, so the upgrade waits until the user closes it. The step makes no schema
        ' change and advances the version anyway, so the message appears only once per database.
        MsgBox("ESTA VERSIÓN QUE CREA EL PLAN CONTABLE YA NO ESTÁ DISPONIBLE. DEBERÁ CARGAR LOS FICHEROS ITE y RIT DE OTRA EMPRESA MÁS ACTUALIZADA.")

        MiVersion = NEWVER
        sqlin = "UPDATE VERSION SET VER = '" & NEWVER & "'"
        Sql(sqlin)
        Me.Abriendo.Text = "Nueva versión " & NEWVER & " actualizada"
        System.Windows.Forms.Application.DoEvents()
    End Sub
    Sub Version_519_520()
        Dim NEWVER As String
        Dim V As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        NEWVER = Mid(MiVersion, 1, 2) + Format(V, "000")
        Dim sqlin = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Sql(sqlin)
        Depura("Actualizando versión " & MiVersion & " a " & NEWVER & "(" & Glo_Catalogo & ")")
        Me.Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NEWVER & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        ' Shows the same message with the same behaviour as the step above. Only the version
        ' number moves on, so two consecutive runs show the message twice.
        MsgBox("ESTA VERSIÓN QUE CREA EL PLAN CONTABLE YA NO ESTÁ DISPONIBLE. DEBERÁ CARGAR LOS FICHEROS ITE y RIT DE OTRA EMPRESA MÁS ACTUALIZADA.")

        MiVersion = NEWVER
        sqlin = "UPDATE VERSION SET VER = '" & NEWVER & "'"
        Sql(sqlin)
        Me.Abriendo.Text = "Nueva versión " & NEWVER & " actualizada"
        System.Windows.Forms.Application.DoEvents()
    End Sub
#End Region

End Class
