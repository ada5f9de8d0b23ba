Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

#Region "Normalizacion de tablas -ESTOS EVENTOS VAN DENTRO DE LA CLASE - PUEDEN SOLO DAR AVISOS DE QUE HAY QUE DESCARGAR LAS TABLAS"

    ''' <summary>
    ''' Each Version_ step raises the stored version by exactly one. The new number comes only from
    ''' MiVersion, never from the method name, so the steps must run in ascending order and each one
    ''' only once per starting version.
    ''' </summary>
    Sub Version_345_346()
        ' Declaraciones de Variables
        Dim wNuevaVersion As String
        Dim wNumVersion As Integer

        ' Preparar los datos
        wNumVersion = Val(Mid(MiVersion, 3, 3)) + 1
        ' Characters 3 to 5 of MiVersion are read as a number plus one and padded to three digits,
        ' and the first two characters are kept as they are. For example, 344 in positions 3 to 5
        ' becomes "345". Anything after the fifth character is not carried into the new value. Val
        ' gives 0 for non-numeric text, which would yield "001".
        wNuevaVersion = Mid(MiVersion, 1, 2) & Format(wNumVersion, "000")

        ' solo válido si sabemos que todos los PC hacen TRANS y la versión lo hace al recepcionar una tabla
        ' ponemos una X delante del Nº de versión: XNNNNNN hasta que se actualice porque el PC inicie y lo cambie a NNNNNN
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & wNuevaVersion & "(" & Glo_Catalogo & ")", False)
        Me.Abriendo.text = "(" & Glo_Catalogo & ") " & "Actualizando versión " & MiVersion & " a " & wNuevaVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        ' DoEvents lets the label text and wait cursor paint before the schema statements block
        ' the form.
        Application.DoEvents()

        '----------------------------------------------------------------
        ' Cambios de las Tablas
        '----------------------------------------------------------------
        If Iniciando7 Then On Error Resume Next

        ' Cambios en la Tarima
        If Not Se_Sustituye_Tabla("CAJM") Then
            ' por si las moscas y nos cargamos la tabla
            Sql(Arregla_Sql("ALTER TABLE CAJM ADD PASCAJM CHAR(4)"), "", False, True)
        End If

        ' When Iniciando7 is True, a failing statement, such as dropping a column that is already
        ' gone, is skipped and the step still records the new version. When it is False, an error
        ' raised here stops the step before the final UPDATE, so VER keeps the X-marked number.
        Sql(Arregla_Sql("ALTER TABLE COB DROP COLUMN CUCCOB"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE COB DROP COLUMN CUACOB"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE PAG DROP COLUMN CUCPAG"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE PAG DROP COLUMN CUAPAG"), "", False, True)


        ' MiVersion is reassigned only after all table changes, so the log line and label above
        ' still show the old number. This UPDATE replaces the X mark written at the start of the
        ' step.
        MiVersion = wNuevaVersion
        Sql("UPDATE VERSION SET VER = '" & wNuevaVersion & "'", "", False, True)
        ' This label replaces the "Espere..." text, so the screen shows which version was reached
        ' after each step.
        Me.Abriendo.text = "Nueva versión " & wNuevaVersion & " actualizada"
        Application.DoEvents()

    End Sub


    Sub Version_344_345()
        ' Declaraciones de Variables
        Dim wNuevaVersion As String
        Dim wNumVersion As Integer

        ' Preparar los datos
        wNumVersion = Val(Mid(MiVersion, 3, 3)) + 1
        wNuevaVersion = Mid(MiVersion, 1, 2) & Format(wNumVersion, "000")

        ' solo válido si sabemos que todos los PC hacen TRANS y la versión lo hace al recepcionar una tabla
        ' ponemos una X delante del Nº de versión: XNNNNNN hasta que se actualice porque el PC inicie y lo cambie a NNNNNN
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & wNuevaVersion & "(" & Glo_Catalogo & ")", False)
        Me.Abriendo.text = "(" & Glo_Catalogo & ") " & "Actualizando versión " & MiVersion & " a " & wNuevaVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        '----------------------------------------------------------------
        ' Cambios de las Tablas
        '----------------------------------------------------------------
        If Iniciando7 Then On Error Resume Next

        If Not Se_Sustituye_Tabla("ART") Then
            ' por si las moscas y nos cargamos la tabla
            Sql(Arregla_Sql("ALTER TABLE ART DROP COLUMN DSCART"), "", False, True)
        End If


        MiVersion = wNuevaVersion
        Sql("UPDATE VERSION SET VER = '" & wNuevaVersion & "'", "", False, True)
        Me.Abriendo.text = "Nueva versión " & wNuevaVersion & " actualizada"
        Application.DoEvents()

    End Sub


    Sub Version_343_344()
        ' Declaraciones de Variables
        Dim wNuevaVersion As String
        Dim wNumVersion As Integer

        ' Preparar los datos
        wNumVersion = Val(Mid(MiVersion, 3, 3)) + 1
        wNuevaVersion = Mid(MiVersion, 1, 2) & Format(wNumVersion, "000")

        ' solo válido si sabemos que todos los PC hacen TRANS y la versión lo hace al recepcionar una tabla
        ' ponemos una X delante del Nº de versión: XNNNNNN hasta que se actualice porque el PC inicie y lo cambie a NNNNNN
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & wNuevaVersion & "(" & Glo_Catalogo & ")", False)
        Me.Abriendo.text = "(" & Glo_Catalogo & ") " & "Actualizando versión " & MiVersion & " a " & wNuevaVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        '----------------------------------------------------------------
        ' Cambios de las Tablas
        '----------------------------------------------------------------
        If Iniciando7 Then On Error Resume Next

        ' DSCART is added here and dropped again by Version_344_345. An upgrade starting below 343
        ' therefore passes through both steps and ends without the column.
        If Not Se_Sustituye_Tabla("ART") Then
            ' por si las moscas y nos cargamos la tabla
            Sql(Arregla_Sql("ALTER TABLE ART ADD DSCART CHAR(1)"), "", False, True)
        End If


        MiVersion = wNuevaVersion
        Sql("UPDATE VERSION SET VER = '" & wNuevaVersion & "'", "", False, True)
        Me.Abriendo.text = "Nueva versión " & wNuevaVersion & " actualizada"
        Application.DoEvents()

    End Sub


    Sub Version_342_343()
        ' Declaraciones de Variables
        Dim wNuevaVersion As String
        Dim wNumVersion As Integer

        ' Preparar los datos
        wNumVersion = Val(Mid(MiVersion, 3, 3)) + 1
        wNuevaVersion = Mid(MiVersion, 1, 2) & Format(wNumVersion, "000")

        ' solo válido si sabemos que todos los PC hacen TRANS y la versión lo hace al recepcionar una tabla
        ' ponemos una X delante del Nº de versión: XNNNNNN hasta que se actualice porque el PC inicie y lo cambie a NNNNNN
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & wNuevaVersion & "(" & Glo_Catalogo & ")", False)
        Me.Abriendo.text = "(" & Glo_Catalogo & ") " & "Actualizando versión " & MiVersion & " a " & wNuevaVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        '----------------------------------------------------------------
        ' Cambios de las Tablas
        '----------------------------------------------------------------
        If Iniciando7 Then On Error Resume Next

        ' A_TARAARA nulls are set to 0 before the column is made NOT NULL, because that ALTER
        ' fails while any row still holds NULL. This block runs only for the IXBERIX company, and
        ' every other company still advances its version.
        If Empresa("IXBERIX") Then
            'campo tara
            Sql(Arregla_Sql("ALTER TABLE DFC ADD A_TARADFC DECIMAL"), "", False, True)
            ' por si las moscas
            Sql(Arregla_Sql("UPDATE ARA SET A_TARAARA = 0 WHERE A_TARAARA IS NULL"), "", False, True)
            ' ahora ya cambiamps la definición a NOT NULL
            Sql(Arregla_Sql("ALTER TABLE ARA ALTER COLUMN A_TARAARA DECIMAL NOT NULL"), "", False, True)
        End If

        ' Cambios en la Tarima
        Sql(Arregla_Sql("CREATE TABLE CAJM ( CODCAJM INTEGER NOT NULL ,  NOMCAJM CHAR(35) NOT NULL,  RESCAJM CHAR(8) )  "), "", False, True)

        ' On SQL Server the key is a clustered primary key, and on other engines it is a unique
        ' index with the same name and column. CODCAJM is declared NOT NULL in the CREATE above,
        ' which a primary key requires. These two statements are sent without Arregla_Sql, so the
        ' bracketed names go to the engine exactly as written.
        If SqlServer Then
            Sql("ALTER TABLE [CAJM] WITH NOCHECK ADD CONSTRAINT [I_CAJM] PRIMARY KEY CLUSTERED ([CODCAJM]) ON [PRIMARY]", "", False, True)
        Else
            Sql("CREATE UNIQUE INDEX [I_CAJM] ON [CAJM]([CODCAJM])", "", False, True)
        End If

        MiVersion = wNuevaVersion
        Sql("UPDATE VERSION SET VER = '" & wNuevaVersion & "'", "", False, True)
        Me.Abriendo.text = "Nueva versión " & wNuevaVersion & " actualizada"
        Application.DoEvents()

    End Sub


    Sub Version_341_342()
        ' Declaraciones de Variables
        Dim wNuevaVersion As String
        Dim wNumVersion As Integer

        ' Preparar los datos
        wNumVersion = Val(Mid(MiVersion, 3, 3)) + 1
        wNuevaVersion = Mid(MiVersion, 1, 2) & Format(wNumVersion, "000")

        ' solo válido si sabemos que todos los PC hacen TRANS y la versión lo hace al recepcionar una tabla
        ' ponemos una X delante del Nº de versión: XNNNNNN hasta que se actualice porque el PC inicie y lo cambie a NNNNNN
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & wNuevaVersion & "(" & Glo_Catalogo & ")", False)
        Me.Abriendo.text = "(" & Glo_Catalogo & ") " & "Actualizando versión " & MiVersion & " a " & wNuevaVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        '----------------------------------------------------------------
        ' Cambios de las Tablas
        '----------------------------------------------------------------
        If Iniciando7 Then On Error Resume Next

        Sql(Arregla_Sql("ALTER TABLE CRP ADD HORCRP DECIMAL"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE CPP ADD HORCPP DECIMAL"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE CAP ADD HORCAP DECIMAL"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE CFP ADD HORCFP DECIMAL"), "", False, True)


        MiVersion = wNuevaVersion
        Sql("UPDATE VERSION SET VER = '" & wNuevaVersion & "'", "", False, True)
        Me.Abriendo.text = "Nueva versión " & wNuevaVersion & " actualizada"
        Application.DoEvents()

    End Sub

    Sub Version_340_341()
        ' Declaraciones de Variables
        Dim wNuevaVersion As String
        Dim wNumVersion As Integer

        ' Preparar los datos
        wNumVersion = Val(Mid(MiVersion, 3, 3)) + 1
        wNuevaVersion = Mid(MiVersion, 1, 2) & Format(wNumVersion, "000")

        ' solo válido si sabemos que todos los PC hacen TRANS y la versión lo hace al recepcionar una tabla
        ' ponemos una X delante del Nº de versión: XNNNNNN hasta que se actualice porque el PC inicie y lo cambie a NNNNNN
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & wNuevaVersion & "(" & Glo_Catalogo & ")", False)
        Me.Abriendo.text = "(" & Glo_Catalogo & ") " & "Actualizando versión " & MiVersion & " a " & wNuevaVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        '----------------------------------------------------------------
        ' Cambios de las Tablas
        '----------------------------------------------------------------
        If Iniciando7 Then On Error Resume Next

        ' Only IXBERIX gets the two DAC columns. Version_342_343 later adds the matching tare
        ' column to DFC, for the same company only.
        If Empresa("IXBERIX") Then
            Sql(Arregla_Sql("ALTER TABLE DAC ADD A_PESADAC CHAR(3)"), "", False, True)
            Sql(Arregla_Sql("ALTER TABLE DAC ADD A_TARADAC DECIMAL"), "", False, True)
        End If


        MiVersion = wNuevaVersion
        Sql("UPDATE VERSION SET VER = '" & wNuevaVersion & "'", "", False, True)
        Me.Abriendo.text = "Nueva versión " & wNuevaVersion & " actualizada"
        Application.DoEvents()

    End Sub

    Sub Version_339_340()
        ' Declaraciones de Variables
        Dim wNuevaVersion As String
        Dim wNumVersion As Integer

        ' Preparar los datos
        wNumVersion = Val(Mid(MiVersion, 3, 3)) + 1
        wNuevaVersion = Mid(MiVersion, 1, 2) & Format(wNumVersion, "000")

        ' solo válido si sabemos que todos los PC hacen TRANS y la versión lo hace al recepcionar una tabla
        ' ponemos una X delante del Nº de versión: XNNNNNN hasta que se actualice porque el PC inicie y lo cambie a NNNNNN
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & wNuevaVersion & "(" & Glo_Catalogo & ")", False)
        Me.Abriendo.text = "(" & Glo_Catalogo & ") " & "Actualizando versión " & MiVersion & " a " & wNuevaVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        '----------------------------------------------------------------
        ' Cambios de las Tablas
        '----------------------------------------------------------------
        If Iniciando7 Then On Error Resume Next

        Sql(Arregla_Sql("ALTER TABLE CRC ADD INCCRC VARCHAR(35)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE CPC ADD INCCPC VARCHAR(35)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE CAC ADD INCCAC VARCHAR(35)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE CFC ADD INCCFC VARCHAR(35)"), "", False, True)


        MiVersion = wNuevaVersion
        Sql("UPDATE VERSION SET VER = '" & wNuevaVersion & "'", "", False, True)
        Me.Abriendo.text = "Nueva versión " & wNuevaVersion & " actualizada"
        Application.DoEvents()

    End Sub

    Sub Version_338_339()
        ' Declaraciones de Variables
        Dim wNuevaVersion As String
        Dim wNumVersion As Integer

        ' Preparar los datos
        wNumVersion = Val(Mid(MiVersion, 3, 3)) + 1
        wNuevaVersion = Mid(MiVersion, 1, 2) & Format(wNumVersion, "000")

        ' solo válido si sabemos que todos los PC hacen TRANS y la versión lo hace al recepcionar una tabla
        ' ponemos una X delante del Nº de versión: XNNNNNN hasta que se actualice porque el PC inicie y lo cambie a NNNNNN
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & wNuevaVersion & "(" & Glo_Catalogo & ")", False)
        Me.Abriendo.text = "(" & Glo_Catalogo & ") " & "Actualizando versión " & MiVersion & " a " & wNuevaVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        '----------------------------------------------------------------
        ' Cambios de las Tablas
        '----------------------------------------------------------------
        If Iniciando7 Then On Error Resume Next


        If Not Se_Sustituye_Tabla("ART") Then
            ' por si las moscas y nos cargamos la tabla
            Sql(Arregla_Sql("ALTER TABLE ART ADD PABART CHAR(1)"), "", False, True)
        End If

        Sql(Arregla_Sql("ALTER TABLE CLI ADD DP1CLI DECIMAL"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE CLI ADD DE1CLI DECIMAL"), "", False, True)

        MiVersion = wNuevaVersion
        Sql("UPDATE VERSION SET VER = '" & wNuevaVersion & "'", "", False, True)
        Me.Abriendo.text = "Nueva versión " & wNuevaVersion & " actualizada"
        Application.DoEvents()

    End Sub

    Sub Version_337_338()
        ' Declaraciones de Variables
        Dim wNuevaVersion As String
        Dim wNumVersion As Integer

        ' Preparar los datos
        wNumVersion = Val(Mid(MiVersion, 3, 3)) + 1
        wNuevaVersion = Mid(MiVersion, 1, 2) & Format(wNumVersion, "000")

        ' solo válido si sabemos que todos los PC hacen TRANS y la versión lo hace al recepcionar una tabla
        ' ponemos una X delante del Nº de versión: XNNNNNN hasta que se actualice porque el PC inicie y lo cambie a NNNNNN
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & wNuevaVersion & "(" & Glo_Catalogo & ")", False)
        Me.Abriendo.text = "(" & Glo_Catalogo & ") " & "Actualizando versión " & MiVersion & " a " & wNuevaVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        '----------------------------------------------------------------
        ' Cambios de las Tablas
        '----------------------------------------------------------------
        If Iniciando7 Then On Error Resume Next


        ' If HARA already exists, the CREATE fails. With Iniciando7 set, that failure is skipped,
        ' and the key statements below then run against the existing table.
        Sql(Arregla_Sql("CREATE TABLE HARA ( ARTHARA CHAR(15) NOT NULL ,  ALMHARA INTEGER NOT NULL ,  LOTHARA CHAR(20) NOT NULL ,  LINHARA INTEGER NOT NULL ,  FECHARA DATETIME NOT NULL ,  HORHARA DECIMAL,  USUHARA CHAR(10) NOT NULL,  OBSHARA MEMO )  "), "", False, True)

        ' The HARA key spans article, warehouse, lot and line. All four are NOT NULL in the
        ' CREATE, so one article, warehouse and lot can hold many history lines, told apart only
        ' by LINHARA. A second row with the same four values is rejected by either the clustered
        ' key or the unique index.
        If SqlServer Then
            Sql("ALTER TABLE [HARA] WITH NOCHECK ADD CONSTRAINT [I_HARA] PRIMARY KEY CLUSTERED ([ARTHARA],[ALMHARA],[LOTHARA],[LINHARA]) ON [PRIMARY]", "", False, True)
        Else
            Sql("CREATE UNIQUE INDEX [I_HARA] ON [HARA]([ARTHARA],[ALMHARA],[LOTHARA],[LINHARA])", "", False, True)
        End If

        MiVersion = wNuevaVersion
        Sql("UPDATE VERSION SET VER = '" & wNuevaVersion & "'", "", False, True)
        Me.Abriendo.text = "Nueva versión " & wNuevaVersion & " actualizada"
        Application.DoEvents()

    End Sub


#End Region


End Class
