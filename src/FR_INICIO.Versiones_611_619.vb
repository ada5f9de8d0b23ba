' Each sub moves the database schema forward one version step. It derives the next version string
' from MiVersion, stores an 'X'-prefixed copy of the current version in VERSION while working, and
' runs its own DDL or data statements through Sql (most first through Arregla_Sql). It then writes
' the new version to both MiVersion and the VERSION table. The subs share MiVersion, Glo_Catalogo,
' Iniciando7 and the Abriendo label. The target number always comes from MiVersion, not from the
' sub's name, so a sub run out of sequence still writes MiVersion plus one while applying its own
' changes.
Imports System.Management

Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

    Sub Version_618_619()
        Dim i As Integer, Version_Anterior As String, Nueva_Version As String


        ' Characters 3 to 5 of MiVersion are the step number and the first two are kept as they
        ' are. For example, "V1618" gives Mid "618", i = 619 and Nueva_Version "V1619". Format
        ' "000" keeps three digits, so "V1005" becomes "V1006". Val returns 0 for non-numeric
        ' text, which would give "001".
        i = Val(Mid$(MiVersion, 3, 3)) + 1
        Nueva_Version = Mid$(MiVersion, 1, 2) + Format(i, "000")

        ' The 'X' prefix stays in VERSION whenever this sub stops before the final UPDATE, such as
        ' when an error propagates out of it. The stored value then differs from any plain version
        ' string.
        Sql("UPDATE VERSION SET VER = 'X" + MiVersion + "'")

        Depura("Actualizando versión " + MiVersion + " a " + Nueva_Version + "(" + Glo_Catalogo + ")")

        Abriendo.Text = "(" + Glo_Catalogo + ") Actualizando versión " + MiVersion + " a " + Nueva_Version + ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        ' Only while Iniciando7 is true are statement failures skipped, such as adding a column
        ' that already exists. In that case the sub still goes on to record the new version.
        ' Otherwise the first error leaves the sub with VERSION still X-marked and MiVersion
        ' unchanged.
        If Iniciando7 Then On Error Resume Next

        ' This UPDATE ... FROM form with ISNULL is run only on SQL Server. It fills LOCARA from
        ' LOCART for warehouse 1, and only where LOCARA is still empty and LOCART has a value, so
        ' existing locations are kept.
        If SqlServer AndAlso Not Se_Sustituye_Tabla("ARA") Then Sql("UPDATE ARA SET LOCARA = LOCART FROM ART INNER JOIN ARA ON ARTARA = CODART WHERE ALMARA = 1 AND ISNULL(LOCARA,'') = '' AND ISNULL(LOCART,'') <> ''")

        Dim tb_Comando As String

        tb_Comando = "ALTER TABLE DF2 ADD HORDF2 DECIMAL"
        ' Every portable DDL string passes through Arregla_Sql before execution. The SQL
        ' Server-specific statements below are sent to Sql unchanged.
        tb_Comando = Arregla_Sql(tb_Comando)
        Sql(tb_Comando)

        ' ART columns are added only when Se_Sustituye_Tabla reports that ART is not being
        ' replaced. ARA uses the same guard below.
        If Not Se_Sustituye_Tabla("ART") Then

            tb_Comando = "ALTER TABLE ART ADD COPIMAART VARCHAR(15)"
            tb_Comando = Arregla_Sql(tb_Comando)
            Sql(tb_Comando)

            tb_Comando = "ALTER TABLE ART ADD DTPVART VARCHAR(35)"
            tb_Comando = Arregla_Sql(tb_Comando)
            Sql(tb_Comando)

        End If

        If Not Se_Sustituye_Tabla("ARA") Then

            tb_Comando = "ALTER TABLE ARA ADD PORSERARA DECIMAL"
            tb_Comando = Arregla_Sql(tb_Comando)
            Sql(tb_Comando)

        End If

        ' The CLI columns have no guard and are always attempted.
        tb_Comando = "ALTER TABLE CLI ADD CYCDIACLI INTEGER"
        tb_Comando = Arregla_Sql(tb_Comando)
        Sql(tb_Comando)
        tb_Comando = "ALTER TABLE CLI ADD CYCANOCLI CHAR(1)"
        tb_Comando = Arregla_Sql(tb_Comando)
        Sql(tb_Comando)

        ' MiVersion is updated before VERSION so that the next step computes its target from the
        ' new value.
        MiVersion = Nueva_Version
        Sql("UPDATE VERSION SET VER = '" + Nueva_Version + "'")
        Abriendo.Text = "Nueva versión " + Nueva_Version + " actualizada"
        Application.DoEvents()

    End Sub

    Sub Version_617_618()
        Dim i As Integer, Version_Anterior As String, Nueva_Version As String
        Dim tb_Comando As String

        i = Val(Mid$(MiVersion, 3, 3)) + 1
        Nueva_Version = Mid$(MiVersion, 1, 2) + Format(i, "000")

        Sql("UPDATE VERSION SET VER = 'X" + MiVersion + "'")

        Depura("Actualizando versión " + MiVersion + " a " + Nueva_Version + "(" + Glo_Catalogo + ")")

        Abriendo.Text = "(" + Glo_Catalogo + ") Actualizando versión " + MiVersion + " a " + Nueva_Version + ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        ' The new table is created without a key. Its uniqueness on CODOPEHOR is added next, in a
        ' form that depends on the engine.
        tb_Comando = "CREATE TABLE OPEHOR ( CODOPEHOR INT NOT NULL ,  OPEOPEHOR INT NOT NULL ,  FECOPEHOR DATE NOT NULL ,  HINOPEHOR DECIMAL NOT NULL ,  HFIOPEHOR DECIMAL NOT NULL )"
        tb_Comando = Arregla_Sql(tb_Comando)
        Sql(tb_Comando)

        If SqlServer Then
            ' On SQL Server the key is a clustered primary key, and NOCHECK skips validating
            ' existing rows. Other engines get a unique index with the same name, so later code
            ' can refer to I_OPEHOR either way.
            tb_Comando = "ALTER TABLE [OPEHOR] WITH NOCHECK ADD CONSTRAINT [I_OPEHOR] PRIMARY KEY CLUSTERED ([CODOPEHOR]) ON [PRIMARY]"
            Sql(tb_Comando)
        Else
            tb_Comando = "CREATE UNIQUE INDEX [I_OPEHOR] ON [OPEHOR]([CODOPEHOR])"
            Sql(tb_Comando)
        End If


        MiVersion = Nueva_Version
        Sql("UPDATE VERSION SET VER = '" + Nueva_Version + "'")
        Abriendo.Text = "Nueva versión " + Nueva_Version + " actualizada"
        Application.DoEvents()

    End Sub

    Sub Version_616_617()
        Dim i As Integer, Version_Anterior As String, Nueva_Version As String
        Dim tb_Comando As String

        i = Val(Mid$(MiVersion, 3, 3)) + 1
        Nueva_Version = Mid$(MiVersion, 1, 2) + Format(i, "000")

        Sql("UPDATE VERSION SET VER = 'X" + MiVersion + "'")

        Depura("Actualizando versión " + MiVersion + " a " + Nueva_Version + "(" + Glo_Catalogo + ")")

        Abriendo.Text = "(" + Glo_Catalogo + ") Actualizando versión " + MiVersion + " a " + Nueva_Version + ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        ' This step makes no schema change. It only advances the stored version so the chain of
        ' steps stays continuous.
        If Iniciando7 Then On Error Resume Next

        MiVersion = Nueva_Version
        Sql("UPDATE VERSION SET VER = '" + Nueva_Version + "'")
        Abriendo.Text = "Nueva versión " + Nueva_Version + " actualizada"
        Application.DoEvents()

    End Sub

    Sub Version_615_616()
        Dim i As Integer, Version_Anterior As String, Nueva_Version As String
        Dim tb_Comando As String

        i = Val(Mid$(MiVersion, 3, 3)) + 1
        Nueva_Version = Mid$(MiVersion, 1, 2) + Format(i, "000")

        Sql("UPDATE VERSION SET VER = 'X" + MiVersion + "'")

        Depura("Actualizando versión " + MiVersion + " a " + Nueva_Version + "(" + Glo_Catalogo + ")")

        Abriendo.Text = "(" + Glo_Catalogo + ") Actualizando versión " + MiVersion + " a " + Nueva_Version + ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        ' Four audit-style columns are added to CAC as separate statements. Under Resume Next, one
        ' failing column does not stop the others.
        tb_Comando = "ALTER TABLE CAC ADD IMSONCAC CHAR(1)"
        tb_Comando = Arregla_Sql(tb_Comando)
        Sql(tb_Comando)
        tb_Comando = "ALTER TABLE CAC ADD IMFECCAC DATETIME"
        tb_Comando = Arregla_Sql(tb_Comando)
        Sql(tb_Comando)
        tb_Comando = "ALTER TABLE CAC ADD IMUSUCAC CHAR(10)"
        tb_Comando = Arregla_Sql(tb_Comando)
        Sql(tb_Comando)
        tb_Comando = "ALTER TABLE CAC ADD IMHORCAC DECIMAL"
        tb_Comando = Arregla_Sql(tb_Comando)
        Sql(tb_Comando)

        MiVersion = Nueva_Version
        Sql("UPDATE VERSION SET VER = '" + Nueva_Version + "'")
        Abriendo.Text = "Nueva versión " + Nueva_Version + " actualizada"
        Application.DoEvents()

    End Sub

    Sub Version_614_615()
        Dim i As Integer, Version_Anterior As String, Nueva_Version As String
        Dim tb_Comando As String

        i = Val(Mid$(MiVersion, 3, 3)) + 1
        Nueva_Version = Mid$(MiVersion, 1, 2) + Format(i, "000")

        Sql("UPDATE VERSION SET VER = 'X" + MiVersion + "'")

        Depura("Actualizando versión " + MiVersion + " a " + Nueva_Version + "(" + Glo_Catalogo + ")")

        Abriendo.Text = "(" + Glo_Catalogo + ") Actualizando versión " + MiVersion + " a " + Nueva_Version + ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        ' Same four-column pattern as the CAC step, applied to CFC.
        tb_Comando = "ALTER TABLE CFC ADD IMSONCFC CHAR(1)"
        tb_Comando = Arregla_Sql(tb_Comando)
        Sql(tb_Comando)
        tb_Comando = "ALTER TABLE CFC ADD IMFECCFC DATETIME"
        tb_Comando = Arregla_Sql(tb_Comando)
        Sql(tb_Comando)
        tb_Comando = "ALTER TABLE CFC ADD IMUSUCFC CHAR(10)"
        tb_Comando = Arregla_Sql(tb_Comando)
        Sql(tb_Comando)
        tb_Comando = "ALTER TABLE CFC ADD IMHORCFC DECIMAL"
        tb_Comando = Arregla_Sql(tb_Comando)
        Sql(tb_Comando)

        MiVersion = Nueva_Version
        Sql("UPDATE VERSION SET VER = '" + Nueva_Version + "'")
        Abriendo.Text = "Nueva versión " + Nueva_Version + " actualizada"
        Application.DoEvents()

    End Sub

    Sub Version_613_614()
        Dim i As Integer, Version_Anterior As String, Nueva_Version As String
        Dim tb_Comando As String

        i = Val(Mid$(MiVersion, 3, 3)) + 1
        Nueva_Version = Mid$(MiVersion, 1, 2) + Format(i, "000")

        Sql("UPDATE VERSION SET VER = 'X" + MiVersion + "'")

        Depura("Actualizando versión " + MiVersion + " a " + Nueva_Version + "(" + Glo_Catalogo + ")")

        Abriendo.Text = "(" + Glo_Catalogo + ") Actualizando versión " + MiVersion + " a " + Nueva_Version + ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        ' UPCDMO is the only column here given a DEFAULT. The other DMO and CFA columns are added
        ' without defaults.
        tb_Comando = "ALTER TABLE DMO ADD UPCDMO DECIMAL DEFAULT 0"
        tb_Comando = Arregla_Sql(tb_Comando)
        Sql(tb_Comando)
        tb_Comando = "ALTER TABLE DMO ADD CCOORIDMO CHAR(8)"
        tb_Comando = Arregla_Sql(tb_Comando)
        Sql(tb_Comando)
        tb_Comando = "ALTER TABLE DMO ADD FASORIDMO CHAR(5)"
        tb_Comando = Arregla_Sql(tb_Comando)
        Sql(tb_Comando)
        tb_Comando = "ALTER TABLE DMO ADD CCODESDMO CHAR(8)"
        tb_Comando = Arregla_Sql(tb_Comando)
        Sql(tb_Comando)
        tb_Comando = "ALTER TABLE DMO ADD FASDESDMO CHAR(5)"
        tb_Comando = Arregla_Sql(tb_Comando)
        Sql(tb_Comando)

        tb_Comando = "ALTER TABLE CFA ADD CCOCFA CHAR(8)"
        tb_Comando = Arregla_Sql(tb_Comando)
        Sql(tb_Comando)
        tb_Comando = "ALTER TABLE CFA ADD FASCFA CHAR(5)"
        tb_Comando = Arregla_Sql(tb_Comando)
        Sql(tb_Comando)

        MiVersion = Nueva_Version
        Sql("UPDATE VERSION SET VER = '" + Nueva_Version + "'")
        Abriendo.Text = "Nueva versión " + Nueva_Version + " actualizada"
        Application.DoEvents()

    End Sub

    Sub Version_612_613()

        Dim i As Integer, Version_Anterior As String, Nueva_Version As String
        Dim tb_Comando As String

        i = Val(Mid$(MiVersion, 3, 3)) + 1
        Nueva_Version = Mid$(MiVersion, 1, 2) + Format(i, "000")

        Sql("UPDATE VERSION SET VER = 'X" + MiVersion + "'")

        Depura("Actualizando versión " + MiVersion + " a " + Nueva_Version + "(" + Glo_Catalogo + ")")

        Abriendo.Text = "(" + Glo_Catalogo + ") Actualizando versión " + MiVersion + " a " + Nueva_Version + ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        tb_Comando = "ALTER TABLE CRP ADD EMSONCRP CHAR(1)"
        tb_Comando = Arregla_Sql(tb_Comando)
        Sql(tb_Comando)
        tb_Comando = "ALTER TABLE CRP ADD EMFECCRP DATETIME"
        tb_Comando = Arregla_Sql(tb_Comando)
        Sql(tb_Comando)
        tb_Comando = "ALTER TABLE CRP ADD EMUSUCRP CHAR(10)"
        tb_Comando = Arregla_Sql(tb_Comando)
        Sql(tb_Comando)
        tb_Comando = "ALTER TABLE CPP ADD EMSONCPP CHAR(1)"
        tb_Comando = Arregla_Sql(tb_Comando)
        Sql(tb_Comando)
        tb_Comando = "ALTER TABLE CPP ADD EMFECCPP DATETIME"
        tb_Comando = Arregla_Sql(tb_Comando)
        Sql(tb_Comando)
        tb_Comando = "ALTER TABLE CPP ADD EMUSUCPP CHAR(10)"
        tb_Comando = Arregla_Sql(tb_Comando)
        Sql(tb_Comando)

        tb_Comando = "ALTER TABLE DIE ADD IVADIE CHAR(1)"
        tb_Comando = Arregla_Sql(tb_Comando)
        Sql(tb_Comando)

        ' The flag is false when ARA is being replaced, in which case neither the column nor its
        ' fill is applied.
        Dim Se_Actualiza_ARA As Boolean = True

        If Se_Sustituye_Tabla("ARA") Then Se_Actualiza_ARA = False
        If Se_Actualiza_ARA Then
            tb_Comando = "ALTER TABLE ARA ADD LOCARA VARCHAR(12)"
            tb_Comando = Arregla_Sql(tb_Comando)
            Sql(tb_Comando)

            If SqlServer Then
                ' Unlike the later fill in Version_618_619, this one does not check whether LOCARA
                ' is already set. Every warehouse-1 row whose article has a location gets LOCART,
                ' and the fill runs only on SQL Server.
                tb_Comando = "UPDATE ARA SET LOCARA = LOCART FROM ARA INNER JOIN ART ON ARTARA = CODART WHERE ALMARA = 1 AND ISNULL(LOCART,'') <> ''"
                Sql(tb_Comando)
            End If
        End If

        MiVersion = Nueva_Version
        Sql("UPDATE VERSION SET VER = '" + Nueva_Version + "'")
        Abriendo.Text = "Nueva versión " + Nueva_Version + " actualizada"
        Application.DoEvents()

    End Sub

    Sub Version_611_612()

        Dim i As Integer, Version_Anterior As String, Nueva_Version As String
        Dim tb_Comando As String

        i = Val(Mid$(MiVersion, 3, 3)) + 1
        Nueva_Version = Mid$(MiVersion, 1, 2) + Format(i, "000")

        Sql("UPDATE VERSION SET VER = 'X" + MiVersion + "'")

        Depura("Actualizando versión " + MiVersion + " a " + Nueva_Version + "(" + Glo_Catalogo + ")")

        Abriendo.Text = "(" + Glo_Catalogo + ") Actualizando versión " + MiVersion + " a " + Nueva_Version + ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        ' A single DECIMAL column is added to DFP. The rest of the sub is the shared version
        ' bookkeeping.
        tb_Comando = "ALTER TABLE DFP ADD ICODFP DECIMAL"
        tb_Comando = Arregla_Sql(tb_Comando)
        Sql(tb_Comando)

        MiVersion = Nueva_Version
        Sql("UPDATE VERSION SET VER = '" + Nueva_Version + "'")
        Abriendo.Text = "Nueva versión " + Nueva_Version + " actualizada"
        Application.DoEvents()

    End Sub

End Class
