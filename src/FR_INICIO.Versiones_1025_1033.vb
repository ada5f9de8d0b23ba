' Upgrades the database schema one version at a time, with each Sub moving MiVersion forward by
' one step. Every method follows the same sequence. It first stores an X-prefixed copy of the
' current version in VERSION and shows progress on the Abriendo label. Next it runs its ALTER,
' CREATE and INSERT statements through Sql, most of them passed through Arregla_Sql first. Finally
' it writes the new version back and assigns it to MiVersion. Each step computes its target from
' the current MiVersion, so the methods must be called in ascending order.
Imports System.Data.SqlClient
Imports Prinerex.ConectorSql
'Imports System.Windows
Imports System.Data.SqlTypes
Imports System.Math
Imports System.Net.Http
Imports System.Net.Http.Headers
Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

#Region "D"

    Sub Version_1025_1026()
        Dim VerImpo As String
        ' Characters 3 to 6 of MiVersion are read as a number and incremented. If those characters
        ' are 1025, NumVer is 1026. Val stops at the first non-digit and returns 0 for an empty
        ' slice, which would give 0001. The first two characters are then kept as they are, and
        ' Format pads the number to four digits, so 7 becomes 0007.
        Dim NumVer As Integer = CInt(Val(Mid(MiVersion, 3, 4)) + 1)
        VerImpo = Mid(MiVersion, 1, 2) & Format(NumVer, "0000")
        ' The stored version stays X-prefixed until the final UPDATE at the end of the method
        ' runs. A step that stops partway therefore leaves a version value that differs from the
        ' clean one.
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
        Depura("Actualizando versión " & MiVersion & " a " & VerImpo & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & VerImpo & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        ' DoEvents lets the label text and wait cursor repaint before the schema statements start
        ' to block the UI thread.
        Application.DoEvents()
        ' Failed statements are skipped only while Iniciando7 is true. Otherwise there is no local
        ' handler, so an error escaping a call ends the method before the version is advanced.
        If Iniciando7 Then
            On Error Resume Next
        End If

        Dim TMP4 As String
        '-2014-10-21(Nº de embalajes en recepciones)
        TMP4 = Arregla_Sql("ALTER TABLE CRP ADD EMBCRP INTEGER")
        Sql(TMP4, "")
        '********************************************
        MiVersion = VerImpo
        Sql("UPDATE VERSION SET VER = '" & MiVersion & "'")
        Abriendo.Text = "Nueva versión " & VerImpo & " actualizada"
        System.Windows.Forms.Application.DoEvents()

    End Sub

#End Region

#Region "U"
    Sub Version_1026_1027()
        Dim VerImpo As String
        Dim NumVer As Integer = CInt(Val(Mid(MiVersion, 3, 4)) + 1)
        VerImpo = Mid(MiVersion, 1, 2) & Format(NumVer, "0000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
        Depura("Actualizando versión " & MiVersion & " a " & VerImpo & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & VerImpo & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If

        Dim TMP4 As String
        TMP4 = "ALTER TABLE CFC ADD SIISNCFC CHAR(1)"
        Sql(Arregla_Sql(TMP4))
        TMP4 = "ALTER TABLE CFC ADD SIIFECCFC DATE"
        Sql(Arregla_Sql(TMP4))
        TMP4 = "ALTER TABLE CFP ADD SIISNCFP CHAR(1)"
        Sql(Arregla_Sql(TMP4))
        TMP4 = "ALTER TABLE CFP ADD SIIFECCFP DATE"
        Sql(Arregla_Sql(TMP4))
        ' NOT NULL with DEFAULT '1' fills every existing TLV row with DIETLV = 1, so the unique
        ' index built on CLITLV and DIETLV below can be created on existing data.
        TMP4 = "ALTER TABLE TLV ADD DIETLV INTEGER NOT NULL DEFAULT '1'"
        Sql(Arregla_Sql(TMP4))

        '-2015-05-29(Eliminación cliente: Salto de línea después de cada OPcomando GO)
        Sql("ALTER TABLE [TLV] DROP CONSTRAINT [I_TLV]")
        ' The old I_TLV constraint must be dropped first because the new index reuses the same
        ' name. Existing rows then share DIETLV = 1, so the index can only be built if CLITLV
        ' values are already distinct.
        Sql("CREATE UNIQUE INDEX [I_TLV] ON [TLV]([CLITLV],[DIETLV])",, False) 'Error no captura

        '-2015-06-05(Alta tarjetas libro visitas: Ampliación campos para multi división)
        Sql("ALTER TABLE ALM ADD CLIDIEALM INTEGER")
        ' These two ALM columns are added without going through Arregla_Sql, so the raw text is
        ' sent to Sql exactly as written.
        Sql("ALTER TABLE ALM ADD CODDIEALM INTEGER")
        '********************************************

        MiVersion = VerImpo
        Sql("UPDATE VERSION SET VER = '" & MiVersion & "'")
        Abriendo.Text = "Nueva versión " & VerImpo & " actualizada"
        System.Windows.Forms.Application.DoEvents()

    End Sub

    Sub Version_1027_1028()
        Dim VerImpo As String
        Dim NumVer As Integer = CInt(Val(Mid(MiVersion, 3, 4)) + 1)
        VerImpo = Mid(MiVersion, 1, 2) & Format(NumVer, "0000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
        Depura("Actualizando versión " & MiVersion & " a " & VerImpo & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & VerImpo & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If

        ' The same pattern as TLV applies here. Existing HTLV rows get DIEHTLV = 1 from the
        ' default before the unique index over client, DIEHTLV and line is rebuilt under the
        ' reused name I_HTLV.
        Sql("ALTER TABLE HTLV ADD DIEHTLV INTEGER NOT NULL DEFAULT '1'")
        Sql("ALTER TABLE [HTLV] DROP CONSTRAINT [I_HTLV]")
        Sql("CREATE UNIQUE INDEX [I_HTLV] ON [HTLV]([CLIHTLV],[DIEHTLV],[LINHTLV])",, False) 'Error no captura

        MiVersion = VerImpo
        Sql("UPDATE VERSION SET VER = '" & MiVersion & "'")
        Abriendo.Text = "Nueva versión " & VerImpo & " actualizada"
        System.Windows.Forms.Application.DoEvents()

    End Sub

    Sub Version_1028_1029()
        Dim VerImpo As String
        Dim NumVer As Integer = CInt(Val(Mid(MiVersion, 3, 4)) + 1)
        VerImpo = Mid(MiVersion, 1, 2) & Format(NumVer, "0000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
        Depura("Actualizando versión " & MiVersion & " a " & VerImpo & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & VerImpo & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If

        ' No type is declared for TMP4 and TMP5, so both are Object and simply hold the strings
        ' returned by Arregla_Sql.
        Dim TMP4, TMP5
        'CON LOS EFECTOS MAL AGRUPADOS AGRUPAR POR BANCO, ABONO Y MES
        Sql("ALTER TABLE AGV ADD DIEAGV INTEGER NOT NULL DEFAULT '1'")

        'MULTI DIVISION EN LIBRO VISITAS
        TMP4 = Arregla_Sql("DROP INDEX HTLV.I_HTLV")
        Sql(TMP4)
        ' WITH NOCHECK skips validating existing rows when the constraint is added, and ON
        ' [PRIMARY] places the clustered key in the primary filegroup, which is SQL Server syntax.
        Sql("ALTER TABLE [HTLV] WITH NOCHECK ADD CONSTRAINT [I_HTLV] PRIMARY KEY CLUSTERED ([CLIHTLV],[DIEHTLV],[LINHTLV]) ON [PRIMARY]")
        TMP5 = Arregla_Sql("DROP INDEX TLV.I_TLV")
        Sql(TMP5)
        Sql("ALTER TABLE [TLV] WITH NOCHECK ADD CONSTRAINT [I_TLV] PRIMARY KEY CLUSTERED ([CLITLV],[DIETLV]) ON [PRIMARY]")
        ' These four CFA columns are altered in place to VARCHAR(40), using the raw statement
        ' without Arregla_Sql.
        Sql("ALTER TABLE CFA ALTER COLUMN CERTDOCFA VARCHAR(40)")
        Sql("ALTER TABLE CFA ALTER COLUMN ACTADOCFA VARCHAR(40)")
        Sql("ALTER TABLE CFA ALTER COLUMN CERTCFA VARCHAR(40)")
        Sql("ALTER TABLE CFA ALTER COLUMN PARMATCFA VARCHAR(40)")

        MiVersion = VerImpo
        Sql("UPDATE VERSION SET VER = '" & MiVersion & "'")
        Abriendo.Text = "Nueva versión " & VerImpo & " actualizada"
        System.Windows.Forms.Application.DoEvents()

    End Sub

    Sub Version_1029_1030()
        Dim VerImpo As String
        Dim NumVer As Integer = CInt(Val(Mid(MiVersion, 3, 4)) + 1)
        VerImpo = Mid(MiVersion, 1, 2) & Format(NumVer, "0000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
        Depura("Actualizando versión " & MiVersion & " a " & VerImpo & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & VerImpo & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If

        Dim TMPROW As DataRow
        Dim TMP4
        'Ampliar caracteres en campos datos población
        TMP4 = Arregla_Sql("ALTER TABLE POB ALTER COLUMN CPTPOB VARCHAR(200)")
        Sql(TMP4, "")
        TMP4 = Arregla_Sql("ALTER TABLE POB ALTER COLUMN TE1POB VARCHAR(200)")
        Sql(TMP4)
        TMP4 = Arregla_Sql("ALTER TABLE POB ALTER COLUMN TE2POB VARCHAR(200)")
        Sql(TMP4, "")
        TMP4 = Arregla_Sql("ALTER TABLE POB ALTER COLUMN TE3POB VARCHAR(200)")
        Sql(TMP4)

        ' The BLQCLIARA column is added only when Se_Sustituye_Tabla returns False for ARA.
        If Not Se_Sustituye_Tabla("ARA") Then
            Sql(Arregla_Sql("ALTER TABLE ARA ADD BLQCLIARA CHAR(1)"), "")
        End If

        '-2013-02-07(Prepacing 5 Decimales)
        TMPROW = New_row("DPP")
        ' New_row supplies a row whose Table lists the current DPP columns, and IndexOf returns -1
        ' for a missing name. All eight DECIMAL(19,6) changes therefore run only when A_CANRDPP
        ' exists, and the other seven columns are not checked individually.
        If TMPROW.Table.Columns.IndexOf("A_CANRDPP") <> -1 Then
            Sql(Arregla_Sql("ALTER TABLE DPP ALTER COLUMN A_CANRDPP DECIMAL(19,6)"))
            Sql(Arregla_Sql("ALTER TABLE DPP ALTER COLUMN A_PCAJDPP DECIMAL(19,6)"), "")
            Sql(Arregla_Sql("ALTER TABLE DPP ALTER COLUMN A_PENVDPP DECIMAL(19,6)"))
            Sql(Arregla_Sql("ALTER TABLE DPP ALTER COLUMN A_PESRDPP DECIMAL(19,6)"), "")
            Sql(Arregla_Sql("ALTER TABLE DPP ALTER COLUMN A_PESVDPP DECIMAL(19,6)"))
            Sql(Arregla_Sql("ALTER TABLE DPP ALTER COLUMN A_PVORIDPP DECIMAL(19,6)"), "")
            Sql(Arregla_Sql("ALTER TABLE DPP ALTER COLUMN A_TARADPP DECIMAL(19,6)"))
            Sql(Arregla_Sql("ALTER TABLE DPP ALTER COLUMN F_PESBDPP DECIMAL(19,6)"), "")
        End If

        TMPROW = New_row("DPC")
        ' The same presence check is applied to DPC. The three DPC columns are converted only when
        ' A_PESNDPC is found in the row's table.
        If TMPROW.Table.Columns.IndexOf("A_PESNDPC") <> -1 Then
            Sql(Arregla_Sql("ALTER TABLE DPC ALTER COLUMN A_PESNDPC DECIMAL(19,6)"))
            Sql(Arregla_Sql("ALTER TABLE DPC ALTER COLUMN A_TARADPC DECIMAL(19,6)"), "")
            Sql(Arregla_Sql("ALTER TABLE DPC ALTER COLUMN F_PESBDPC DECIMAL(19,6)"))
        End If

        ' Unlike DPP and DPC, the DCO and DPL columns are altered without first checking that they
        ' exist.
        Sql(Arregla_Sql("ALTER TABLE DCO ALTER COLUMN LC1DCO DECIMAL(19,6)"), "")
        Sql(Arregla_Sql("ALTER TABLE DPL ALTER COLUMN MT2DPL DECIMAL(19,6)"))
        Sql(Arregla_Sql("ALTER TABLE DPL ALTER COLUMN PESDPL DECIMAL(19,6)"), "")

        MiVersion = VerImpo
        Sql("UPDATE VERSION SET VER = '" & MiVersion & "'")
        Abriendo.Text = "Nueva versión " & VerImpo & " actualizada"
        System.Windows.Forms.Application.DoEvents()

    End Sub

    Sub Version_1030_1031()
        Dim VerImpo As String
        Dim NumVer As Integer = CInt(Val(Mid(MiVersion, 3, 4)) + 1)
        VerImpo = Mid(MiVersion, 1, 2) & Format(NumVer, "0000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
        Depura("Actualizando versión " & MiVersion & " a " & VerImpo & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & VerImpo & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If

        ' No precision is given for DECIMAL, so on SQL Server these columns take the default
        ' precision 18 and scale 0.
        Sql(Arregla_Sql("ALTER TABLE DAS ADD DEBDAS DECIMAL"), "")
        Sql(Arregla_Sql("ALTER TABLE DAS ADD HABDAS DECIMAL"))

        MiVersion = VerImpo
        Sql("UPDATE VERSION SET VER = '" & MiVersion & "'")
        Abriendo.Text = "Nueva versión " & VerImpo & " actualizada"
        System.Windows.Forms.Application.DoEvents()

    End Sub

    Sub Version_1031_1032()
        Dim VerImpo As String
        Dim NumVer As Integer = CInt(Val(Mid(MiVersion, 3, 4)) + 1)
        VerImpo = Mid(MiVersion, 1, 2) & Format(NumVer, "0000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
        Depura("Actualizando versión " & MiVersion & " a " & VerImpo & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & VerImpo & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If
        Dim TMP4

        ' CRC gains two DATE columns. CLA gains three columns typed CHAR(3), CHAR(1) and INT,
        ' whose names include CRC.
        TMP4 = Arregla_Sql("ALTER TABLE CRC ADD FEICLACRC DATE")
        Sql(TMP4, "")
        TMP4 = Arregla_Sql("ALTER TABLE CRC ADD FEFCLACRC DATE")
        Sql(TMP4)
        TMP4 = Arregla_Sql("ALTER TABLE CLA ADD DOCCRCCLA CHAR(3)")
        Sql(TMP4, "")
        TMP4 = Arregla_Sql("ALTER TABLE CLA ADD TIPCRCCLA CHAR(1)")
        Sql(TMP4)
        TMP4 = Arregla_Sql("ALTER TABLE CLA ADD NUMCRCCLA INT")
        Sql(TMP4, "")

        MiVersion = VerImpo
        Sql("UPDATE VERSION SET VER = '" & MiVersion & "'")
        Abriendo.Text = "Nueva versión " & VerImpo & " actualizada"
        System.Windows.Forms.Application.DoEvents()
    End Sub

    Sub Version_1032_1033()
        Dim VerImpo As String
        Dim NumVer As Integer = CInt(Val(Mid(MiVersion, 3, 4)) + 1)
        VerImpo = Mid(MiVersion, 1, 2) & Format(NumVer, "0000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
        Depura("Actualizando versión " & MiVersion & " a " & VerImpo & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & VerImpo & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If

        Dim TMP4
        ' The CAS columns repeat the SIISN/SIIFEC pair that earlier steps added to CFC and CFP,
        ' using the same types, CHAR(1) and DATE.
        TMP4 = Arregla_Sql("ALTER TABLE CAS ADD SIISNCAS CHAR(1)")
        Sql(TMP4, "")
        TMP4 = Arregla_Sql("ALTER TABLE CAS ADD SIIFECCAS DATE")
        Sql(TMP4, "")
        TMP4 = Arregla_Sql("ALTER TABLE ART ALTER COLUMN LOCART VARCHAR(40)")
        Sql(TMP4, "")
        TMP4 = Arregla_Sql("ALTER TABLE ARA ALTER COLUMN LOCARA VARCHAR(40)")
        Sql(TMP4, "")

        ' Campos AGRUPACION
        If SqlServer And Not Se_Sustituye_Tabla("ART") Then
            ' AGRUART is added only when SqlServer is true and Se_Sustituye_Tabla returns False
            ' for ART. Both operands of And are always evaluated.
            Sql(Arregla_Sql("ALTER TABLE ART ADD AGRUART VARCHAR(10)"), "")
        End If
        ' AGRU is created with two NOT NULL columns. If the table already exists, the CREATE
        ' fails, and that failure is skipped only while Iniciando7 is true.
        Sql(Arregla_Sql("CREATE TABLE AGRU ( " _
             & "CODAGRU VARCHAR(10) NOT NULL " _
             & ",  NOMAGRU VARCHAR(65) NOT NULL " _
             & ")"), "")
        ' The key on CODAGRU depends on the engine. SQL Server gets a clustered primary key, while
        ' other engines get a unique index, and both are named I_AGRU.
        If SqlServer Then
            Sql("ALTER TABLE [AGRU] WITH NOCHECK ADD CONSTRAINT [I_AGRU] PRIMARY KEY CLUSTERED ([CODAGRU]) ON [PRIMARY]")
        Else
            Sql("CREATE UNIQUE INDEX [I_AGRU] ON [AGRU]([CODAGRU])")
        End If

        ' NOT NULL with a DEFAULT fills the existing TC1 rows, so both columns can be added to a
        ' table that already holds data.
        TMP4 = Arregla_Sql("ALTER TABLE TC1 ADD DMARTC1 CHAR(5) NOT NULL DEFAULT ''")
        Sql(TMP4, "")
        TMP4 = Arregla_Sql("ALTER TABLE TC1 ADD HMARTC1 CHAR(5) NOT NULL DEFAULT 'ZZZZZ'")
        Sql(TMP4, "")

        'Campo EFACTUCLI blq contab
        TMP4 = Arregla_Sql("ALTER TABLE CLI ADD EFACTUCLI CHAR(1)") 'Efectos agrupados por mes y forma pago y banco
        Sql(TMP4, "")
        TMP4 = Arregla_Sql("ALTER TABLE CFC ADD EFACTUCFC CHAR(1)") 'Efectos agrupados por mes y forma pago y banco
        ' EFACTUCFC is the only statement in this method called with False as the third argument.
        Sql(TMP4, "", False) 'Error no captura

        ' Eight PAR rows are inserted, one statement each, all with USUPAR 'XTODOS' and CATPAR
        ' 'EMPRE'. Each insert is independent, so while errors are resumed, one failure (for
        ' example a row already present) does not stop the rest.
        Sql("INSERT INTO PAR (CODPAR,VALPAR,NOMPAR,USUPAR,CATPAR) VALUES ('EMPLIB', 'X', 'Inscripción en Registro Mercantil: Libro', 'XTODOS', 'EMPRE')", "")
        Sql("INSERT INTO PAR (CODPAR,VALPAR,NOMPAR,USUPAR,CATPAR) VALUES ('EMPREG', 'XXXXXXXXXX', 'Inscripción en Registro Mercantil: Registro de', 'XTODOS', 'EMPRE')")
        Sql("INSERT INTO PAR (CODPAR,VALPAR,NOMPAR,USUPAR,CATPAR) VALUES ('EMPHOJ', 'X', 'Inscripción en Registro Mercantil: Hoja', 'XTODOS', 'EMPRE')", "")
        Sql("INSERT INTO PAR (CODPAR,VALPAR,NOMPAR,USUPAR,CATPAR) VALUES ('EMPFOL', 'X', 'Inscripción en Registro Mercantil: Folio', 'XTODOS', 'EMPRE')")
        Sql("INSERT INTO PAR (CODPAR,VALPAR,NOMPAR,USUPAR,CATPAR) VALUES ('EMPSEC', 'X', 'Inscripción en Registro Mercantil: Sección', 'XTODOS', 'EMPRE')", "")
        Sql("INSERT INTO PAR (CODPAR,VALPAR,NOMPAR,USUPAR,CATPAR) VALUES ('EMPVOL', 'X', 'Inscripción en Registro Mercantil: Volumen', 'XTODOS', 'EMPRE')")
        Sql("INSERT INTO PAR (CODPAR,VALPAR,NOMPAR,USUPAR,CATPAR) VALUES ('EMPCNOCNAE', '00000', 'CNO/CNAE Asignado por el INE', 'XTODOS', 'EMPRE')", "")
        Sql("INSERT INTO PAR (CODPAR,VALPAR,NOMPAR,USUPAR,CATPAR) VALUES ('EMPCPOBINE', 'XXXXX', 'Código de Población asignado por el INE', 'XTODOS', 'EMPRE')")

        ' Every existing CLI row receives 'J' in PTCCLI from the default, which satisfies the NOT
        ' NULL constraint.
        Sql(Arregla_Sql("ALTER TABLE CLI ADD PTCCLI CHAR(1) NOT NULL DEFAULT 'J'"), "")

        MiVersion = VerImpo
        ' This UPDATE replaces the X-prefixed marker written at the start with the new clean
        ' version.
        Sql("UPDATE VERSION SET VER = '" & MiVersion & "'")
        Abriendo.Text = "Nueva versión " & VerImpo & " actualizada"
        System.Windows.Forms.Application.DoEvents()


    End Sub

#End Region

End Class
