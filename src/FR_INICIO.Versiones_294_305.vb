Imports Prinerex.Comun_Publico
Imports Prinerex.Datos
Imports System.Data.OleDb
Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

#Region " CÓDIGO AUTOGENERADO POR EL DISEÑADOR DE WINDOWS FORMS "


#End Region


#Region " Actualizar versiones "
    ''' <summary>
    ''' Each step raises whatever MiVersion holds by one. It does not check that the current value
    ''' is 304, so the steps must run in ascending order, one after another.
    ''' </summary>
    Sub Version_304_305()
        'AQUI SE PODRAN AGREGAR BLOQUES DE CREACION DE ESTRUCTURAS TANTO DE TABLAS NUEVAS COMO DE NUEVOS CAMPOS DE TABLAS EXISTENTES, QUE SERAN EJECUTADAS CUANDO SE ABRA LA BASE CON MENOR VERSION OMO DESCONECTADA
        Dim Nueva_Version As String
        Dim siguiente As Integer

        ' The new number keeps the first two characters of MiVersion and adds one to characters 3
        ' to 5, padded to three digits. For example, "xx304" gives siguiente 305 and Nueva_Version
        ' "xx305". If those characters are not numeric, Val returns 0 and the result ends in
        ' "001". A value past 999 gives four digits, so the string grows by one character.
        siguiente = Val(Mid(MiVersion, 3, 3)) + 1
        Nueva_Version = Mid(MiVersion, 1, 2) & Format(siguiente, "000")
        ' The stored version is marked with a leading X before any schema change. VER is only
        ' rewritten without the X at the end of the method, so an early Exit Sub leaves the
        ' X-marked value in VERSION.
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & Nueva_Version & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Nueva_Version & ". Espere..."
        ' The wait cursor and DoEvents let the label text repaint before the SQL statements keep
        ' the form busy.
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        ' Errors are only skipped while Iniciando7 is set. In that case a failing statement does
        ' not leave the method, and the version is still advanced at the end. Otherwise a runtime
        ' error leaves before VER is rewritten.
        If Iniciando7 Then On Error Resume Next
        Dim Sql1 As String
        Dim ok As Boolean


        '*** ACTUALIZACIONES DE CADA VERSION

        Sql1 = "CREATE TABLE VCLI ( CLIVCLI INTEGER NOT NULL ,  LINVCLI SMALLINT NOT NULL ,  FECVCLI DATETIME NOT NULL ,  HORVCLI DECIMAL NOT NULL ,  OBSVCLI MEMO )  "
        Sql1 = Arregla_Sql(Sql1) 'CAMBIARA DEPENDIENDO DEL PROVEEDOR DE LA BASE DE DATOS
        Sql(Sql1, "", ok, True)
        ' If VCLI could not be created, the step stops here. No key is added, and VERSION keeps
        ' the X-marked value.
        If Not ok Then Exit Sub
        ' Both branches give VCLI the same name and columns, client plus line. SQL Server gets a
        ' clustered primary key, and other providers get a unique index.
        If SqlServer Then
            Sql("ALTER TABLE [VCLI] WITH NOCHECK ADD CONSTRAINT [I_VCLI] PRIMARY KEY CLUSTERED ([CLIVCLI],[LINVCLI]) ON [PRIMARY]", "", False, True)
        Else
            Sql("CREATE UNIQUE INDEX [I_VCLI] ON [VCLI]([CLIVCLI],[LINVCLI])", "", False, True)
        End If

        ' Only installations where Empresa("OFTA") holds get O_INF and the extra CLI columns.
        ' Other installations advance to the same version number without them.
        If Empresa("OFTA") Then
            'tablas de oftalmologia
            Sql1 = "CREATE TABLE O_INF ( CLIO_INF INTEGER NOT NULL ,  LINO_INF SMALLINT NOT NULL ,  FECO_INF DATETIME NOT NULL ,  ANTPO_INF MEMO ,  ANTFO_INF MEMO ,  EXAO_INF MEMO ,  AGSODO_INF MEMO ,  AGSOIO_INF MEMO ,  AGCODO_INF MEMO ,  AGCOIO_INF MEMO ,  BIOODO_INF MEMO ,  BIOOIO_INF MEMO ,  TENODO_INF MEMO ,  TENOIO_INF MEMO ,  MOTOEO_INF MEMO ,  MOTOIO_INF MEMO ,  FONO_INF MEMO ,  DIAGO_INF MEMO ,  ACTIO_INF MEMO ,  INCIO_INF MEMO )  "
            Sql1 = Arregla_Sql(Sql1) 'CAMBIARA DEPENDIENDO DEL PROVEEDOR DE LA BASE DE DATOS
            Sql(Sql1, "", ok, True)
            ' Each oftalmology statement is checked in turn. The first failure ends the step
            ' before the version is recorded.
            If Not ok Then Exit Sub
            If SqlServer Then
                Sql("ALTER TABLE [O_INF] WITH NOCHECK ADD CONSTRAINT [I_O_INF] PRIMARY KEY CLUSTERED ([CLIO_INF],[LINO_INF]) ON [PRIMARY]", "", ok, True) : If Not ok Then Exit Sub
            Else
                Sql("CREATE UNIQUE INDEX [I_O_INF] ON [O_INF]([CLIO_INF],[LINO_INF])", "", ok, True) : If Not ok Then Exit Sub
            End If

            ' Both CLI columns are added without NOT NULL, so existing rows stay valid.
            Sql1 = "ALTER TABLE CLI ADD O_SCLI CHAR(1)"
            Sql1 = Arregla_Sql(Sql1) 'CAMBIARA DEPENDIENDO DEL PROVEEDOR DE LA BASE DE DATOS
            Sql(Sql1, "", ok, True) : If Not ok Then Exit Sub

            Sql1 = "ALTER TABLE CLI ADD O_FNCLI DATETIME"
            Sql1 = Arregla_Sql(Sql1) 'CAMBIARA DEPENDIENDO DEL PROVEEDOR DE LA BASE DE DATOS
            Sql(Sql1, "", ok, True) : If Not ok Then Exit Sub
        End If


        '*** ACTUALIZACION DE VERSION
        MiVersion = Nueva_Version
        ' This line is reached only if no check above has exited. It replaces the X-marked value
        ' with the new number.
        Sql("UPDATE VERSION SET VER = '" & Nueva_Version & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & Nueva_Version & " actualizada"
        Application.DoEvents()
    End Sub
    Sub Version_303_304()
        'AQUI SE PODRAN AGREGAR BLOQUES DE CREACION DE ESTRUCTURAS TANTO DE TABLAS NUEVAS COMO DE NUEVOS CAMPOS DE TABLAS EXISTENTES, QUE SERAN EJECUTADAS CUANDO SE ABRA LA BASE CON MENOR VERSION OMO DESCONECTADA
        Dim Nueva_Version As String
        Dim siguiente As Integer

        siguiente = Val(Mid(MiVersion, 3, 3)) + 1
        Nueva_Version = Mid(MiVersion, 1, 2) & Format(siguiente, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & Nueva_Version & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Nueva_Version & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next
        Dim Sql1 As String
        Dim ok As Boolean

        ' The outcome of these changes is not checked. The version advances even if a provider
        ' rejects ALTER COLUMN.
        Sql1 = "ALTER TABLE CAJ ALTER COLUMN CLACAJ CHAR(3)"
        Sql1 = Arregla_Sql(Sql1) 'CAMBIARA DEPENDIENDO DEL PROVEEDOR DE LA BASE DE DATOS
        Sql(Sql1, "", False, True)

        ' REECFGPRE is added as VARCHAR(200) in Version_301_302. This change to MEMO only applies
        ' if that step ran first.
        Sql1 = "ALTER TABLE CFGPRE ALTER COLUMN REECFGPRE MEMO"
        Sql1 = Arregla_Sql(Sql1) 'CAMBIARA DEPENDIENDO DEL PROVEEDOR DE LA BASE DE DATOS
        Sql(Sql1, "", False, True)


        '*** ACTUALIZACION DE VERSION
        MiVersion = Nueva_Version
        Sql("UPDATE VERSION SET VER = '" & Nueva_Version & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & Nueva_Version & " actualizada"
        Application.DoEvents()
    End Sub
    Sub Version_302_303()
        'AQUI SE PODRAN AGREGAR BLOQUES DE CREACION DE ESTRUCTURAS TANTO DE TABLAS NUEVAS COMO DE NUEVOS CAMPOS DE TABLAS EXISTENTES, QUE SERAN EJECUTADAS CUANDO SE ABRA LA BASE CON MENOR VERSION OMO DESCONECTADA
        Dim Nueva_Version As String
        Dim siguiente As Integer

        siguiente = Val(Mid(MiVersion, 3, 3)) + 1
        Nueva_Version = Mid(MiVersion, 1, 2) & Format(siguiente, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & Nueva_Version & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Nueva_Version & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next
        Dim Sql1 As String
        Dim ok As Boolean

        'clave primaria en venta anual
        Sql1 = "CREATE TABLE M04 ( CLIM04 INTEGER NOT NULL ,  ANOM04 INTEGER NOT NULL ,  ARTM04 CHAR(15) NOT NULL ,  UV01M04 DECIMAL,  UV02M04 DECIMAL,  UV03M04 DECIMAL,  UV04M04 DECIMAL,  UV05M04 DECIMAL,  UV06M04 DECIMAL,  UV07M04 DECIMAL,  UV08M04 DECIMAL,  UV09M04 DECIMAL,  UV10M04 DECIMAL,  UV11M04 DECIMAL,  UV12M04 DECIMAL,  IV01M04 DECIMAL,  IV02M04 DECIMAL,  IV03M04 DECIMAL,  IV04M04 DECIMAL,  IV05M04 DECIMAL,  IV06M04 DECIMAL,  IV07M04 DECIMAL,  IV08M04 DECIMAL,  IV09M04 DECIMAL,  IV10M04 DECIMAL,  IV11M04 DECIMAL,  IV12M04 DECIMAL )  "
        Sql1 = Arregla_Sql(Sql1) 'CAMBIARA DEPENDIENDO DEL PROVEEDOR DE LA BASE DE DATOS
        ' Unlike VCLI, the creation result is not checked here. The key or index is attempted even
        ' if M04 was not created.
        Sql(Sql1, "", False, True)
        ' The key of M04 is client, year and article. The same three columns are used as a
        ' clustered primary key on SQL Server and as a unique index elsewhere.
        If SqlServer Then
            Sql("ALTER TABLE [M04] WITH NOCHECK ADD CONSTRAINT [I_M04] PRIMARY KEY CLUSTERED ([CLIM04],[ANOM04],[ARTM04]) ON [PRIMARY]", "", False, True)
        Else
            Sql("CREATE UNIQUE INDEX [I_M04] ON [M04]([CLIM04],[ANOM04],[ARTM04])", "", False, True)
        End If

        '*** ACTUALIZACION DE VERSION
        MiVersion = Nueva_Version
        Sql("UPDATE VERSION SET VER = '" & Nueva_Version & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & Nueva_Version & " actualizada"
        Application.DoEvents()
    End Sub
    Sub Version_301_302()
        'AQUI SE PODRAN AGREGAR BLOQUES DE CREACION DE ESTRUCTURAS TANTO DE TABLAS NUEVAS COMO DE NUEVOS CAMPOS DE TABLAS EXISTENTES, QUE SERAN EJECUTADAS CUANDO SE ABRA LA BASE CON MENOR VERSION OMO DESCONECTADA
        Dim Nueva_Version As String
        Dim siguiente As Integer

        siguiente = Val(Mid(MiVersion, 3, 3)) + 1
        Nueva_Version = Mid(MiVersion, 1, 2) & Format(siguiente, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & Nueva_Version & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Nueva_Version & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next
        Dim Sql1 As String

        ' This adds the column that Version_303_304 later changes to MEMO.
        Sql1 = Arregla_Sql("ALTER TABLE CFGPRE ADD REECFGPRE VARCHAR(200)")
        Sql(Sql1, "", False, True)

        '*** ACTUALIZACION DE VERSION
        MiVersion = Nueva_Version
        Sql("UPDATE VERSION SET VER = '" & Nueva_Version & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & Nueva_Version & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' This step makes no schema change and only advances the stored version by one.
    ''' </summary>
    Sub Version_300_301()
        'AQUI SE PODRAN AGREGAR BLOQUES DE CREACION DE ESTRUCTURAS TANTO DE TABLAS NUEVAS COMO DE NUEVOS CAMPOS DE TABLAS EXISTENTES, QUE SERAN EJECUTADAS CUANDO SE ABRA LA BASE CON MENOR VERSION OMO DESCONECTADA
        Dim Nueva_Version As String
        Dim siguiente As Integer

        siguiente = Val(Mid(MiVersion, 3, 3)) + 1
        Nueva_Version = Mid(MiVersion, 1, 2) & Format(siguiente, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & Nueva_Version & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Nueva_Version & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        '*** ACTUALIZACION DE VERSION
        MiVersion = Nueva_Version
        Sql("UPDATE VERSION SET VER = '" & Nueva_Version & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & Nueva_Version & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' This step makes no schema change and only advances the stored version by one.
    ''' </summary>
    Sub Version_299_300()
        'AQUI SE PODRAN AGREGAR BLOQUES DE CREACION DE ESTRUCTURAS TANTO DE TABLAS NUEVAS COMO DE NUEVOS CAMPOS DE TABLAS EXISTENTES, QUE SERAN EJECUTADAS CUANDO SE ABRA LA BASE CON MENOR VERSION OMO DESCONECTADA
        Dim Nueva_Version As String
        Dim siguiente As Integer

        siguiente = Val(Mid(MiVersion, 3, 3)) + 1
        Nueva_Version = Mid(MiVersion, 1, 2) & Format(siguiente, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & Nueva_Version & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Nueva_Version & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        '*** ACTUALIZACION DE VERSION
        MiVersion = Nueva_Version
        Sql("UPDATE VERSION SET VER = '" & Nueva_Version & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & Nueva_Version & " actualizada"
        Application.DoEvents()
    End Sub
    Sub Version_298_299()
        'AQUI SE PODRAN AGREGAR BLOQUES DE CREACION DE ESTRUCTURAS TANTO DE TABLAS NUEVAS COMO DE NUEVOS CAMPOS DE TABLAS EXISTENTES, QUE SERAN EJECUTADAS CUANDO SE ABRA LA BASE CON MENOR VERSION OMO DESCONECTADA
        Dim Nueva_Version As String
        Dim siguiente As Integer

        siguiente = Val(Mid(MiVersion, 3, 3)) + 1
        Nueva_Version = Mid(MiVersion, 1, 2) & Format(siguiente, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & Nueva_Version & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Nueva_Version & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next
        Dim Sql1 As String

        ' SU1BCO must exist before the UPDATE below copies SUFBCO into it. Swapping the two
        ' statements makes the copy fail.
        Sql1 = "ALTER TABLE BCO ADD SU1BCO CHAR(3)"
        Sql1 = Arregla_Sql(Sql1) 'CAMBIARA DEPENDIENDO DEL PROVEEDOR DE LA BASE DE DATOS
        Sql(Sql1, "", False, True)
        ' The copy runs once, here, so existing banks start with SU1BCO equal to SUFBCO.
        Sql("UPDATE BCO SET SU1BCO = SUFBCO", "", False, True)

        '*** ACTUALIZACION DE VERSION
        MiVersion = Nueva_Version
        Sql("UPDATE VERSION SET VER = '" & Nueva_Version & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & Nueva_Version & " actualizada"
        Application.DoEvents()
    End Sub
    Sub Version_297_298()
        'AQUI SE PODRAN AGREGAR BLOQUES DE CREACION DE ESTRUCTURAS TANTO DE TABLAS NUEVAS COMO DE NUEVOS CAMPOS DE TABLAS EXISTENTES, QUE SERAN EJECUTADAS CUANDO SE ABRA LA BASE CON MENOR VERSION OMO DESCONECTADA
        Dim Nueva_Version As String
        Dim siguiente As Integer

        siguiente = Val(Mid(MiVersion, 3, 3)) + 1
        Nueva_Version = Mid(MiVersion, 1, 2) & Format(siguiente, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & Nueva_Version & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Nueva_Version & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next
        Dim Sql1 As String


        ' MsgBox is modal, so the step waits here until the user closes it. VERSION already holds
        ' the X-marked value while it waits.
        MsgBox("*** AVISO *** Esta actualización conlleva la ampliación de muchos campos de la base de datos" & vbCr & "Espere a que termine y no la interrumpa en ningún caso. Puede tardar bastante tiempo")

        ' BLQ is created with no key or index, so duplicate rows are allowed.
        Sql1 = "CREATE TABLE BLQ (FICBLQ CHAR(5) ,DOCBLQ CHAR(3) ,TIPBLQ CHAR(1) ,NUMBLQ INT ,USUBLQ CHAR (10), EMPBLQ CHAR (10), CAJBLQ TINYINT) "
        Sql1 = Arregla_Sql(Sql1) 'CAMBIARA DEPENDIENDO DEL PROVEEDOR DE LA BASE DE DATOS
        Sql(Sql1, "", False, True)


        '*** ACTUALIZACION DE VERSION
        MiVersion = Nueva_Version
        Sql("UPDATE VERSION SET VER = '" & Nueva_Version & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & Nueva_Version & " actualizada"
        Application.DoEvents()
    End Sub
    Sub Version_296_297()
        'AQUI SE PODRAN AGREGAR BLOQUES DE CREACION DE ESTRUCTURAS TANTO DE TABLAS NUEVAS COMO DE NUEVOS CAMPOS DE TABLAS EXISTENTES, QUE SERAN EJECUTADAS CUANDO SE ABRA LA BASE CON MENOR VERSION OMO DESCONECTADA
        Dim Nueva_Version As String
        Dim siguiente As Integer

        siguiente = Val(Mid(MiVersion, 3, 3)) + 1
        Nueva_Version = Mid(MiVersion, 1, 2) & Format(siguiente, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & Nueva_Version & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Nueva_Version & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next
        Dim Sql1 As String

        ' Each of the fourteen columns is changed by its own statement. No result is checked, so a
        ' failure on one does not stop the rest.
        Sql1 = Arregla_Sql("ALTER TABLE PRE ALTER COLUMN PrpPre_01 DECIMAL")
        Sql(Sql1, "", False, True)
        Sql1 = Arregla_Sql("ALTER TABLE PRE ALTER COLUMN PrpPre_02 DECIMAL")
        Sql(Sql1, "", False, True)
        Sql1 = Arregla_Sql("ALTER TABLE PRE ALTER COLUMN PrpPre_03 DECIMAL")
        Sql(Sql1, "", False, True)
        Sql1 = Arregla_Sql("ALTER TABLE PRE ALTER COLUMN PrpPre_04 DECIMAL")
        Sql(Sql1, "", False, True)
        Sql1 = Arregla_Sql("ALTER TABLE PRE ALTER COLUMN PrpPre_05 DECIMAL")
        Sql(Sql1, "", False, True)
        Sql1 = Arregla_Sql("ALTER TABLE PRE ALTER COLUMN PrpPre_06 DECIMAL")
        Sql(Sql1, "", False, True)
        Sql1 = Arregla_Sql("ALTER TABLE PRE ALTER COLUMN PrpPre_07 DECIMAL")
        Sql(Sql1, "", False, True)
        Sql1 = Arregla_Sql("ALTER TABLE PRE ALTER COLUMN PrpPre_08 DECIMAL")
        Sql(Sql1, "", False, True)
        Sql1 = Arregla_Sql("ALTER TABLE PRE ALTER COLUMN PrpPre_09 DECIMAL")
        Sql(Sql1, "", False, True)
        Sql1 = Arregla_Sql("ALTER TABLE PRE ALTER COLUMN PrpPre_10 DECIMAL")
        Sql(Sql1, "", False, True)
        Sql1 = Arregla_Sql("ALTER TABLE PRE ALTER COLUMN PrpPre_11 DECIMAL")
        Sql(Sql1, "", False, True)
        Sql1 = Arregla_Sql("ALTER TABLE PRE ALTER COLUMN PrpPre_12 DECIMAL")
        Sql(Sql1, "", False, True)
        Sql1 = Arregla_Sql("ALTER TABLE PRE ALTER COLUMN PrpPre_13 DECIMAL")
        Sql(Sql1, "", False, True)
        Sql1 = Arregla_Sql("ALTER TABLE PRE ALTER COLUMN PrpPre_14 DECIMAL")
        Sql(Sql1, "", False, True)

        '*** ACTUALIZACION DE VERSION
        MiVersion = Nueva_Version
        Sql("UPDATE VERSION SET VER = '" & Nueva_Version & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & Nueva_Version & " actualizada"
        Application.DoEvents()
    End Sub
    Sub Version_295_296()
        'AQUI SE PODRAN AGREGAR BLOQUES DE CREACION DE ESTRUCTURAS TANTO DE TABLAS NUEVAS COMO DE NUEVOS CAMPOS DE TABLAS EXISTENTES, QUE SERAN EJECUTADAS CUANDO SE ABRA LA BASE CON MENOR VERSION OMO DESCONECTADA
        Dim Nueva_Version As String
        Dim siguiente As Integer

        siguiente = Val(Mid(MiVersion, 3, 3)) + 1
        Nueva_Version = Mid(MiVersion, 1, 2) & Format(siguiente, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & Nueva_Version & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Nueva_Version & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next
        Dim Sql1 As String

        ' The message box is modal. The column changes below only start after the user closes it.
        MsgBox("*** AVISO *** Esta actualización conlleva la ampliación de muchos campos de la base de datos" & vbCr & "Espere a que termine y no la interrumpa en ningún caso. Puede tardar bastante tiempo")

        ' The CAJ column of each of these eight tables is changed to INT, one statement per table.
        ' No result is checked.
        Sql1 = Arregla_Sql("ALTER TABLE DRC ALTER COLUMN CAJDRC INT")
        Sql(Sql1, "", False, True)
        Sql1 = Arregla_Sql("ALTER TABLE DPC ALTER COLUMN CAJDPC INT")
        Sql(Sql1, "", False, True)
        Sql1 = Arregla_Sql("ALTER TABLE DAC ALTER COLUMN CAJDAC INT")
        Sql(Sql1, "", False, True)
        Sql1 = Arregla_Sql("ALTER TABLE DFC ALTER COLUMN CAJDFC INT")
        Sql(Sql1, "", False, True)
        Sql1 = Arregla_Sql("ALTER TABLE DRP ALTER COLUMN CAJDRP INT")
        Sql(Sql1, "", False, True)
        Sql1 = Arregla_Sql("ALTER TABLE DPP ALTER COLUMN CAJDPP INT")
        Sql(Sql1, "", False, True)
        Sql1 = Arregla_Sql("ALTER TABLE DAP ALTER COLUMN CAJDAP INT")
        Sql(Sql1, "", False, True)
        Sql1 = Arregla_Sql("ALTER TABLE DFP ALTER COLUMN CAJDFP INT")
        Sql(Sql1, "", False, True)

        ' This runs after all eight column changes and before the new version is recorded.
        Version7.Reduce_Log_Mdf(False)

        '*** ACTUALIZACION DE VERSION
        MiVersion = Nueva_Version
        Sql("UPDATE VERSION SET VER = '" & Nueva_Version & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & Nueva_Version & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' This step makes no schema change and only advances the stored version by one.
    ''' </summary>
    Sub Version_294_295()
        'AQUI SE PODRAN AGREGAR BLOQUES DE CREACION DE ESTRUCTURAS TANTO DE TABLAS NUEVAS COMO DE NUEVOS CAMPOS DE TABLAS EXISTENTES, QUE SERAN EJECUTADAS CUANDO SE ABRA LA BASE CON MENOR VERSION OMO DESCONECTADA
        Dim Nueva_Version As String
        Dim siguiente As Integer

        siguiente = Val(Mid(MiVersion, 3, 3)) + 1
        Nueva_Version = Mid(MiVersion, 1, 2) & Format(siguiente, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & Nueva_Version & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Nueva_Version & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        '*** ACTUALIZACION DE VERSION
        MiVersion = Nueva_Version
        Sql("UPDATE VERSION SET VER = '" & Nueva_Version & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & Nueva_Version & " actualizada"
        Application.DoEvents()
    End Sub


#End Region

End Class
