' Upgrades the database schema one version step per method, with the steps sharing the MiVersion
' field and the Datos object. Each step works out the next version string from MiVersion and
' writes the current version back to the VERSION table with an X prefix. It then shows progress on
' the Abriendo label, runs its ALTER, CREATE and DROP statements, and finally stores the new value
' in both MiVersion and the VERSION row. Each step increments whatever MiVersion holds and never
' checks it against its own name, so the steps must be called in ascending order, once per stored
' version. The SqlServer flag chooses between statement forms where the two engines differ, and
' Iniciando7 decides whether an error stops a step or is skipped over.
Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Widens LTRA.TXTLTRA to VARCHAR(500) on SQL Server only. On every engine it adds two
    ''' CHAR(10)/DECIMAL column pairs to OPE, a CHAR(1) column to CFP and a DECIMAL column to ETX,
    ''' and every statement passes through Arregla_Sql before Datos.Sql runs it.
    ''' </summary>
    Sub Version_558_559()
        Dim MiVersionNueva As String

        ' The three characters from position 3 are read as a number and incremented, and the first
        ' two characters are kept unchanged. For example "01558" gives Mid = "558", NuevoValor =
        ' 559 and MiVersionNueva = "01559". Format pads to three digits, so "01098" becomes
        ' "01099". A suffix of 999 yields "1000", which makes the string one character longer.
        Dim NuevoValor As Integer = (Val(Mid(MiVersion, 3, 3)) + 1)
        MiVersionNueva = Mid(MiVersion, 1, 2) & Format(NuevoValor, "000")

        ' Before any change the VERSION row is set to the current version with an X in front. It
        ' is overwritten with the plain new version only at the end of the step, so a step that
        ' stops partway leaves the X-prefixed value stored.
        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        ' The same progress text goes to Depura and to the Abriendo label, with Glo_Catalogo in
        ' parentheses. The DoEvents call below lets the label and the wait cursor repaint before
        ' the statements run on the UI thread.
        Depura("Actualizando versión " & MiVersion & " a " & MiVersionNueva & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiVersionNueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        ' Without this handler, any error raised by the statements below leaves the step at once.
        ' MiVersion then keeps the old value and VERSION keeps the X-prefixed one. The marking and
        ' logging above run before this handler is set.
        If Iniciando7 Then 'Cuando Iniciando7 es True no me salgo en caso de error, actualizo lo máximo posible
            On Error Resume Next
        End If
        '=================================================================================================================
        Dim CadenaSql As String

        ' Only the TXTLTRA widening depends on the engine; the column additions below run on both.
        If SqlServer Then
            CadenaSql = "ALTER TABLE LTRA ALTER COLUMN TXTLTRA VARCHAR(500)"
            Datos.Sql(Arregla_Sql(CadenaSql), "", False, True)
        End If

        CadenaSql = "ALTER TABLE OPE ADD GAS01OPE CHAR(10)"
        Datos.Sql(Arregla_Sql(CadenaSql), "", False, True)

        CadenaSql = "ALTER TABLE OPE ADD IMP01OPE DECIMAL"
        Datos.Sql(Arregla_Sql(CadenaSql), "", False, True)

        CadenaSql = "ALTER TABLE OPE ADD GAS11OPE CHAR(10)"
        Datos.Sql(Arregla_Sql(CadenaSql), "", False, True)

        CadenaSql = "ALTER TABLE OPE ADD IMP11OPE DECIMAL"
        Datos.Sql(Arregla_Sql(CadenaSql), "", False, True)

        CadenaSql = "ALTER TABLE CFP ADD GASCFP CHAR(1)"
        Datos.Sql(Arregla_Sql(CadenaSql), "", False, True)

        CadenaSql = "ALTER TABLE ETX ADD CADETX DECIMAL"
        Datos.Sql(Arregla_Sql(CadenaSql), "", False, True)

        '=================================================================================================================
        MiVersion = MiVersionNueva
        ' MiVersion is set before the table so that the next step, which reads this shared field,
        ' starts from the new value. This UPDATE replaces the X-prefixed marker.
        Datos.Sql("UPDATE VERSION SET VER = '" & MiVersionNueva & "'", "", False, True)
        '--------------------------------------------------------------
        Abriendo.Text = "Nueva versión " & MiVersionNueva & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Changes DCOMES.CCODCOMES to CHAR(6) NOT NULL and rebuilds the DCOMES key around it. These
    ''' statements go to Datos.Sql without Arregla_Sql, because each engine is given its own text
    ''' where the syntax differs.
    ''' </summary>
    Sub Version_557_558()
        Dim MiVersionNueva As String

        Dim NuevoValor As Integer = (Val(Mid(MiVersion, 3, 3)) + 1)
        MiVersionNueva = Mid(MiVersion, 1, 2) & Format(NuevoValor, "000")

        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & MiVersionNueva & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiVersionNueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then 'Cuando Iniciando7 es True no me salgo en caso de error, actualizo lo máximo posible
            On Error Resume Next
        End If
        '=================================================================================================================
        Dim CadenaSql As String

        ' The key must be removed before CCODCOMES can be altered, since a column that belongs to
        ' an index or primary key cannot change type while that key exists. SQL Server drops it as
        ' a constraint; the other engine drops it as an index with DROP INDEX ... ON.
        If SqlServer Then
            CadenaSql = "ALTER TABLE [DCOMES] DROP CONSTRAINT [I_DCOMES]"
            Datos.Sql(CadenaSql, "", False, True)
        Else
            CadenaSql = "DROP INDEX [I_DCOMES] ON [DCOMES]"
            Datos.Sql(CadenaSql, "", False, True)
        End If

        CadenaSql = "ALTER TABLE DCOMES ALTER COLUMN CCODCOMES CHAR(6) NOT NULL"
        Datos.Sql(CadenaSql, "", False, True)

        ' The key is recreated with the same name and the same three columns. On SQL Server it is
        ' a clustered primary key added WITH NOCHECK; elsewhere it is a unique index.
        If SqlServer Then
            CadenaSql = "ALTER TABLE [DCOMES] WITH NOCHECK ADD CONSTRAINT [I_DCOMES] PRIMARY KEY CLUSTERED ([CCODCOMES],[FASDCOMES],[ANODCOMES]) ON [PRIMARY]"
            Datos.Sql(CadenaSql, "", False, True)
        Else
            CadenaSql = "CREATE UNIQUE INDEX [I_DCOMES] ON [DCOMES]([CCODCOMES],[FASDCOMES],[ANODCOMES])"
            Datos.Sql(CadenaSql, "", False, True)
        End If

        '=================================================================================================================
        MiVersion = MiVersionNueva
        Datos.Sql("UPDATE VERSION SET VER = '" & MiVersionNueva & "'", "", False, True)
        '--------------------------------------------------------------
        Abriendo.Text = "Nueva versión " & MiVersionNueva & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Changes MAECCO.CCOMAECCO and DASC.CCODASC to CHAR(6) NOT NULL, the width given to the CCO
    ''' codes in the 554 to 555 step. That step has already dropped the constraint or index on both
    ''' tables.
    ''' </summary>
    Sub Version_556_557()
        Dim MiVersionNueva As String

        Dim NuevoValor As Integer = (Val(Mid(MiVersion, 3, 3)) + 1)
        MiVersionNueva = Mid(MiVersion, 1, 2) & Format(NuevoValor, "000")

        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & MiVersionNueva & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiVersionNueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then 'Cuando Iniciando7 es True no me salgo en caso de error, actualizo lo máximo posible
            On Error Resume Next
        End If
        '=================================================================================================================
        Dim CadenaSql As String

        CadenaSql = "ALTER TABLE MAECCO ALTER COLUMN CCOMAECCO CHAR(6) NOT NULL"
        Datos.Sql(CadenaSql, "", False, True)

        CadenaSql = "ALTER TABLE DASC ALTER COLUMN CCODASC CHAR(6) NOT NULL"
        Datos.Sql(CadenaSql, "", False, True)

        '=================================================================================================================
        MiVersion = MiVersionNueva
        Datos.Sql("UPDATE VERSION SET VER = '" & MiVersionNueva & "'", "", False, True)
        '--------------------------------------------------------------
        Abriendo.Text = "Nueva versión " & MiVersionNueva & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Changes DVCCO.CCODVCCO to CHAR(6) NOT NULL. The 554 to 555 step has already dropped
    ''' FK_DVCCO_DCO on SQL Server, or I_DVCCO on the other engine.
    ''' </summary>
    Sub Version_555_556()
        Dim MiVersionNueva As String

        Dim NuevoValor As Integer = (Val(Mid(MiVersion, 3, 3)) + 1)
        MiVersionNueva = Mid(MiVersion, 1, 2) & Format(NuevoValor, "000")

        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & MiVersionNueva & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiVersionNueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then 'Cuando Iniciando7 es True no me salgo en caso de error, actualizo lo máximo posible
            On Error Resume Next
        End If
        '=================================================================================================================
        Dim CadenaSql As String

        CadenaSql = "ALTER TABLE DVCCO ALTER COLUMN CCODVCCO CHAR(6) NOT NULL"
        Datos.Sql(CadenaSql, "", False, True)

        '=================================================================================================================
        MiVersion = MiVersionNueva
        Datos.Sql("UPDATE VERSION SET VER = '" & MiVersionNueva & "'", "", False, True)
        '--------------------------------------------------------------
        Abriendo.Text = "Nueva versión " & MiVersionNueva & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Step 554 to 555: widens CCO codes to CHAR(6) across many tables and rebuilds the CCO and DCO
    ''' keys. It creates OPECC, copies into it the matching columns of OPE and drops them from OPE.
    ''' On SQL Server it skips the widening on eight tables when any of them is large.
    ''' </summary>
    Sub Version_554_555()
        Dim MiVersionNueva As String

        Dim NuevoValor As Integer = (Val(Mid(MiVersion, 3, 3)) + 1)
        MiVersionNueva = Mid(MiVersion, 1, 2) & Format(NuevoValor, "000")

        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & MiVersionNueva & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiVersionNueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        ' The same error rule matters more here, because this step also moves data out of OPE into
        ' OPECC and then drops the source columns.
        If Iniciando7 Then 'Cuando Iniciando7 es True no me salgo en caso de error, actualizo lo máximo posible
            On Error Resume Next
        End If
        '=================================================================================================================
        Dim Hay_Registros As Boolean = False
        Dim CadenaSql As String

        If SqlServer Then
            If Not Hay_Registros Then
                CadenaSql = "SELECT COUNT(*) FROM DRC"
                ' The single COUNT(*) value is read from the first table, row and column of the
                ' Datos.Sel result and compared as an Object against 10000.
                If Datos.Sel(CadenaSql, "", "", False, False, "", "", False).Tables(0).Rows(0)(0) > 10000 Then
                    Hay_Registros = True
                End If
            End If
            If Not Hay_Registros Then
                CadenaSql = "SELECT COUNT(*) FROM DPC"
                If Datos.Sel(CadenaSql, "", "", False, False, "", "", False).Tables(0).Rows(0)(0) > 10000 Then
                    Hay_Registros = True
                End If
            End If
            If Not Hay_Registros Then
                CadenaSql = "SELECT COUNT(*) FROM DAC"
                If Datos.Sel(CadenaSql, "", "", False, False, "", "", False).Tables(0).Rows(0)(0) > 10000 Then
                    Hay_Registros = True
                End If
            End If
            If Not Hay_Registros Then
                CadenaSql = "SELECT COUNT(*) FROM DFC"
                If Datos.Sel(CadenaSql, "", "", False, False, "", "", False).Tables(0).Rows(0)(0) > 10000 Then
                    Hay_Registros = True
                End If
            End If
            If Not Hay_Registros Then
                CadenaSql = "SELECT COUNT(*) FROM DRP"
                If Datos.Sel(CadenaSql, "", "", False, False, "", "", False).Tables(0).Rows(0)(0) > 10000 Then
                    Hay_Registros = True
                End If
            End If
            If Not Hay_Registros Then
                CadenaSql = "SELECT COUNT(*) FROM DPP"
                If Datos.Sel(CadenaSql, "", "", False, False, "", "", False).Tables(0).Rows(0)(0) > 10000 Then
                    Hay_Registros = True
                End If
            End If
            If Not Hay_Registros Then
                CadenaSql = "SELECT COUNT(*) FROM DAP"
                If Datos.Sel(CadenaSql, "", "", False, False, "", "", False).Tables(0).Rows(0)(0) > 10000 Then
                    Hay_Registros = True
                End If
            End If
            If Not Hay_Registros Then
                CadenaSql = "SELECT COUNT(*) FROM DFP"
                If Datos.Sel(CadenaSql, "", "", False, False, "", "", False).Tables(0).Rows(0)(0) > 10000 Then
                    Hay_Registros = True
                End If
            End If
        End If

        ' The CCO key is removed so that CODCCO can be altered. It is then recreated under the
        ' same name as a unique index on both engines, no longer as a constraint.
        CadenaSql = "ALTER TABLE CCO DROP CONSTRAINT I_CCO"
        Datos.Sql(CadenaSql, "", False, True)

        CadenaSql = "ALTER TABLE CCO ALTER COLUMN CODCCO CHAR(6) NOT NULL"
        Datos.Sql(CadenaSql, "", False, True)

        CadenaSql = "CREATE UNIQUE INDEX [I_CCO] ON [CCO]([CODCCO])"
        Datos.Sql(CadenaSql, "", False, True)

        ' Before DCO's key is touched, the SQL Server path drops the foreign keys of DVCCO, DASC
        ' and MAECCO whose names mention DCO. OBJECT_ID with type 'F' guards each drop, so the
        ' statement does nothing when the constraint is absent. The other engine drops those
        ' tables' I_ indexes instead, and the three tables get their own column changes in the 555
        ' to 556 and 556 to 557 steps.
        If SqlServer Then
            CadenaSql = "IF OBJECT_ID('FK_DVCCO_DCO','F') IS NOT NULL ALTER TABLE DVCCO DROP CONSTRAINT FK_DVCCO_DCO"
            Datos.Sql(CadenaSql, "", False, True)
        Else
            CadenaSql = "DROP INDEX [I_DVCCO] ON [DVCCO]"
            Datos.Sql(CadenaSql, "", False, True)
        End If

        If SqlServer Then
            CadenaSql = "IF OBJECT_ID('FK_DASC_DCO','F') IS NOT NULL ALTER TABLE DASC DROP CONSTRAINT FK_DASC_DCO"
            Datos.Sql(CadenaSql, "", False, True)
        Else
            CadenaSql = "DROP INDEX [I_DASC] ON [DASC]"
            Datos.Sql(CadenaSql, "", False, True)
        End If

        If SqlServer Then
            CadenaSql = "IF OBJECT_ID('FK_MAECCO_DCO','F') IS NOT NULL ALTER TABLE MAECCO DROP CONSTRAINT FK_MAECCO_DCO"
            Datos.Sql(CadenaSql, "", False, True)
        Else
            CadenaSql = "DROP INDEX [I_MAECCO] ON [MAECCO]"
            Datos.Sql(CadenaSql, "", False, True)
        End If

        ' SYSINDEXES is checked so that I_DCO_CCOFAS is dropped only if an index by that name
        ' exists. This runs on SQL Server only.
        If SqlServer Then
            CadenaSql = "IF EXISTS (SELECT NAME FROM SYSINDEXES WHERE NAME = 'I_DCO_CCOFAS') DROP INDEX DCO.I_DCO_CCOFAS"
            Datos.Sql(CadenaSql, "", False, True)
        End If

        ' Follows the same drop, alter and recreate order as for CCO; the recreated unique index
        ' spans CCODCO and LINDCO.
        CadenaSql = "ALTER TABLE DCO DROP CONSTRAINT I_DCO"
        Datos.Sql(CadenaSql, "", False, True)

        CadenaSql = "ALTER TABLE DCO ALTER COLUMN CCODCO CHAR(6) NOT NULL"
        Datos.Sql(CadenaSql, "", False, True)

        CadenaSql = "CREATE UNIQUE INDEX [I_DCO] ON [DCO]([CCODCO],[LINDCO])"
        Datos.Sql(CadenaSql, "", False, True)

        ' These eight widenings are skipped on SQL Server when any of the tables passed the row
        ' threshold. Unlike the key columns above, they are altered without NOT NULL.
        If Not Hay_Registros Then
            CadenaSql = "ALTER TABLE DRC ALTER COLUMN CcoDrc CHAR(6)"
            Datos.Sql(CadenaSql, "", False, True)

            CadenaSql = "ALTER TABLE DPC ALTER COLUMN CcoDpc CHAR(6)"
            Datos.Sql(CadenaSql, "", False, True)

            CadenaSql = "ALTER TABLE DAC ALTER COLUMN CcoDac CHAR(6)"
            Datos.Sql(CadenaSql, "", False, True)

            CadenaSql = "ALTER TABLE DFC ALTER COLUMN CcoDfc CHAR(6)"
            Datos.Sql(CadenaSql, "", False, True)

            CadenaSql = "ALTER TABLE DRP ALTER COLUMN CcoDrp CHAR(6)"
            Datos.Sql(CadenaSql, "", False, True)

            CadenaSql = "ALTER TABLE DPP ALTER COLUMN CcoDpp CHAR(6)"
            Datos.Sql(CadenaSql, "", False, True)

            CadenaSql = "ALTER TABLE DAP ALTER COLUMN CcoDap CHAR(6)"
            Datos.Sql(CadenaSql, "", False, True)

            CadenaSql = "ALTER TABLE DFP ALTER COLUMN CcoDfp CHAR(6)"
            Datos.Sql(CadenaSql, "", False, True)
        End If

        ' DHO and HOPE are widened whatever their size, and neither is counted above.
        CadenaSql = "ALTER TABLE DHO ALTER COLUMN CCODHO CHAR(6)"
        Datos.Sql(CadenaSql, "", False, True)

        CadenaSql = "ALTER TABLE HOPE ALTER COLUMN CCOHOPE CHAR(6)"
        Datos.Sql(CadenaSql, "", False, True)

        CadenaSql = "ALTER TABLE DVCCO ADD AMPDVCCO VARCHAR(35)"
        Datos.Sql(CadenaSql, "", False, True)

        ' OPECC starts with only its two NOT NULL key columns, and the key is created straight
        ' away. The remaining columns are added one statement at a time through Arregla_Sql.
        CadenaSql = "CREATE TABLE OPECC ( OPEOPECC INTEGER NOT NULL ,  LINOPECC INTEGER NOT NULL  )"
        Datos.Sql(Arregla_Sql(CadenaSql), "", False, True)
        If SqlServer Then
            CadenaSql = "ALTER TABLE [OPECC] WITH NOCHECK ADD CONSTRAINT [I_OPECC] PRIMARY KEY CLUSTERED ([OPEOPECC],[LINOPECC]) ON [PRIMARY]"
            Datos.Sql(CadenaSql, "", False, True)
        Else
            CadenaSql = "CREATE UNIQUE INDEX [I_OPECC] ON [OPECC]([OPEOPECC],[LINOPECC])"
            Datos.Sql(CadenaSql, "", False, True)
        End If

        CadenaSql = "ALTER TABLE OPECC ADD TRLOPECC CHAR(1)"
        Datos.Sql(Arregla_Sql(CadenaSql), "", False, True)

        CadenaSql = "ALTER TABLE OPECC ADD TRMOPECC CHAR(1)"
        Datos.Sql(Arregla_Sql(CadenaSql), "", False, True)

        CadenaSql = "ALTER TABLE OPECC ADD TRXOPECC CHAR(1)"
        Datos.Sql(Arregla_Sql(CadenaSql), "", False, True)

        CadenaSql = "ALTER TABLE OPECC ADD TRJOPECC CHAR(1)"
        Datos.Sql(Arregla_Sql(CadenaSql), "", False, True)

        CadenaSql = "ALTER TABLE OPECC ADD TRVOPECC CHAR(1)"
        Datos.Sql(Arregla_Sql(CadenaSql), "", False, True)

        CadenaSql = "ALTER TABLE OPECC ADD TRSOPECC CHAR(1)"
        Datos.Sql(Arregla_Sql(CadenaSql), "", False, True)

        CadenaSql = "ALTER TABLE OPECC ADD TRDOPECC CHAR(1)"
        Datos.Sql(Arregla_Sql(CadenaSql), "", False, True)

        CadenaSql = "ALTER TABLE OPECC ADD FEC1IOPECC DATE"
        Datos.Sql(Arregla_Sql(CadenaSql), "", False, True)

        CadenaSql = "ALTER TABLE OPECC ADD T1IOPECC DECIMAL"
        Datos.Sql(Arregla_Sql(CadenaSql), "", False, True)

        CadenaSql = "ALTER TABLE OPECC ADD T1FOPECC DECIMAL"
        Datos.Sql(Arregla_Sql(CadenaSql), "", False, True)

        CadenaSql = "ALTER TABLE OPECC ADD T2IOPECC DECIMAL"
        Datos.Sql(Arregla_Sql(CadenaSql), "", False, True)

        CadenaSql = "ALTER TABLE OPECC ADD T2FOPECC DECIMAL"
        Datos.Sql(Arregla_Sql(CadenaSql), "", False, True)

        CadenaSql = "ALTER TABLE OPECC ADD TRFIOPECC CHAR(1)"
        Datos.Sql(Arregla_Sql(CadenaSql), "", False, True)

        CadenaSql = "ALTER TABLE OPECC ADD FECFIOPECC DATE"
        Datos.Sql(Arregla_Sql(CadenaSql), "", False, True)

        CadenaSql = "ALTER TABLE OPECC ADD TURCOPECC CHAR(1)"
        Datos.Sql(Arregla_Sql(CadenaSql), "", False, True)

        CadenaSql = "ALTER TABLE OPECC ADD CCOOPECC CHAR(6)"
        Datos.Sql(Arregla_Sql(CadenaSql), "", False, True)

        CadenaSql = "ALTER TABLE OPECC ADD FASOPECC CHAR(5)"
        Datos.Sql(Arregla_Sql(CadenaSql), "", False, True)

        ' The columns dropped from OPE here match the ones just added to OPECC, with the suffix
        ' OPE becoming OPECC. Their values go first to OPECC, as line 1 of each operator.
        CadenaSql = "INSERT INTO OPECC (OPEOPECC, LINOPECC, TRLOPECC, TRMOPECC, TRXOPECC, TRJOPECC, TRVOPECC, TRSOPECC, TRDOPECC, FEC1IOPECC, T1IOPECC, T1FOPECC, T2IOPECC, T2FOPECC, TRFIOPECC, FECFIOPECC, TURCOPECC, CCOOPECC, FASOPECC) " &
            "SELECT CODOPE, 1, TRLOPE, TRMOPE, TRXOPE, TRJOPE, TRVOPE, TRSOPE, TRDOPE, FEC1IOPE, T1IOPE, T1FOPE, T2IOPE, T2FOPE, TRFIOPE, FECFIOPE, TURCOPE, CCOOPE, FASOPE FROM OPE"
        ' The copy must run before the drops below, because after them these values exist only in
        ' OPECC. Each OPE row becomes the pair (CODOPE, 1), so two OPE rows with the same CODOPE
        ' would collide on I_OPECC. When Iniciando7 is True, the drops still run even if this
        ' INSERT fails.
        Datos.Sql(CadenaSql, "", False, True)

        ' Each column is dropped in its own statement, so when errors are skipped a failure on one
        ' column does not keep the others from being dropped.
        CadenaSql = "ALTER TABLE OPE DROP COLUMN TRLOPE "
        Datos.Sql(Arregla_Sql(CadenaSql), "", False, True)

        CadenaSql = "ALTER TABLE OPE DROP COLUMN TRMOPE "
        Datos.Sql(Arregla_Sql(CadenaSql), "", False, True)

        CadenaSql = "ALTER TABLE OPE DROP COLUMN TRXOPE "
        Datos.Sql(Arregla_Sql(CadenaSql), "", False, True)

        CadenaSql = "ALTER TABLE OPE DROP COLUMN TRJOPE "
        Datos.Sql(Arregla_Sql(CadenaSql), "", False, True)

        CadenaSql = "ALTER TABLE OPE DROP COLUMN TRVOPE "
        Datos.Sql(Arregla_Sql(CadenaSql), "", False, True)

        CadenaSql = "ALTER TABLE OPE DROP COLUMN TRSOPE "
        Datos.Sql(Arregla_Sql(CadenaSql), "", False, True)

        CadenaSql = "ALTER TABLE OPE DROP COLUMN TRDOPE "
        Datos.Sql(Arregla_Sql(CadenaSql), "", False, True)

        CadenaSql = "ALTER TABLE OPE DROP COLUMN FEC1IOPE"
        Datos.Sql(Arregla_Sql(CadenaSql), "", False, True)

        CadenaSql = "ALTER TABLE OPE DROP COLUMN T1IOPE "
        Datos.Sql(Arregla_Sql(CadenaSql), "", False, True)

        CadenaSql = "ALTER TABLE OPE DROP COLUMN T1FOPE "
        Datos.Sql(Arregla_Sql(CadenaSql), "", False, True)

        CadenaSql = "ALTER TABLE OPE DROP COLUMN T2IOPE "
        Datos.Sql(Arregla_Sql(CadenaSql), "", False, True)

        CadenaSql = "ALTER TABLE OPE DROP COLUMN T2FOPE "
        Datos.Sql(Arregla_Sql(CadenaSql), "", False, True)

        CadenaSql = "ALTER TABLE OPE DROP COLUMN TRFIOPE "
        Datos.Sql(Arregla_Sql(CadenaSql), "", False, True)

        CadenaSql = "ALTER TABLE OPE DROP COLUMN FECFIOPE "
        Datos.Sql(Arregla_Sql(CadenaSql), "", False, True)

        CadenaSql = "ALTER TABLE OPE DROP COLUMN TURCOPE "
        Datos.Sql(Arregla_Sql(CadenaSql), "", False, True)

        CadenaSql = "ALTER TABLE OPE DROP COLUMN CCOOPE "
        Datos.Sql(Arregla_Sql(CadenaSql), "", False, True)

        CadenaSql = "ALTER TABLE OPE DROP COLUMN FASOPE "
        Datos.Sql(Arregla_Sql(CadenaSql), "", False, True)

        '=================================================================================================================
        MiVersion = MiVersionNueva
        ' From here on, the next step in the chain computes its version from this value rather
        ' than from the one this step started with.
        Datos.Sql("UPDATE VERSION SET VER = '" & MiVersionNueva & "'", "", False, True)
        '--------------------------------------------------------------
        Abriendo.Text = "Nueva versión " & MiVersionNueva & " actualizada"
        Application.DoEvents()
    End Sub

End Class
