' Upgrades the database schema one version at a time, with one method for each version pair from
' 515 to 519, each working from the version held in MiVersion. Every step follows the same path:
' work out the next version number from MiVersion, write an X-marked value to the VERSION table,
' show progress on the Abriendo label, send its ALTER and UPDATE statements through Arregla_Sql
' and Sql, then store the new number in both VERSION and MiVersion. Each step reads MiVersion and
' leaves it one higher, so the steps chain when called in ascending order, starting with
' Version_515_516. When Iniciando7 is true, a failing schema statement is skipped, and the step
' still reaches its final version write.
Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Drops the two OPE flag columns that Version_517_518 adds. Adds SCOZ03 to Z03 only when it is
    ''' missing, and copies NOMMAE into NOMVMAE on every MAE row.
    ''' </summary>
    Sub Version_518_519()

        Dim MiMayor As Integer
        Dim MiMenor As String
        Dim sSql As String
        Dim DS As DataSet

        'Renumerar VERSIÓN

        '=====================================================================================================================================
        '=====================================================================================================================================
        ' ACTUALIZAR BASE

        MiMayor = Val(Mid(MiVersion, 3, 3)) + 1
        ' Takes characters 3 to 5 as the number and keeps the first two as a prefix. For example,
        ' "05518" gives 518, MiMayor 519 and MiMenor "05519". Format "000" pads to three digits,
        ' so 9 becomes "010", but 999 becomes "1000" and makes the string one character longer.
        MiMenor = Mid(MiVersion, 1, 2) & Format(MiMayor, "000")


        ' Stores the current version with an X in front while the step runs. It is replaced by
        ' MiMenor only at the end, so a step that stops early leaves the X-marked value in
        ' VERSION.
        sSql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Sql(sSql)

        Depura("Actualizando versión " & MiVersion & " a " & MiMenor & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiMenor & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        ' Lets the form repaint the label and the wait cursor before the statements below run on
        ' the same thread.
        Application.DoEvents()

        '------------------------------------------------------------------------------------------------------------------------------------
        If Iniciando7 Then
            ' With Iniciando7 true, any failing statement after this point is passed over and the
            ' next one runs. An example is adding a column that already exists or dropping one
            ' that is gone. With it false, the first error leaves the method before the new
            ' version is written.
            On Error Resume Next
        End If

        '=====================================================================================================================================
        sSql = "SELECT * FROM Z03"
        DS = Sel(sSql)
        ' Reads Z03's column list from the returned table and issues the ALTER only when SCOZ03 is
        ' absent, so running this step again does not re-add the column.
        If DS.Tables(0).Columns.IndexOf("SCOZ03") = -1 Then
            sSql = Arregla_Sql("ALTER TABLE Z03 ADD SCOZ03 CHAR(1)")
            Sql(sSql)
        End If


        sSql = Arregla_Sql("ALTER TABLE OPE DROP COLUMN ISNOPE")
        Sql(sSql)
        sSql = Arregla_Sql("ALTER TABLE OPE DROP COLUMN ISNDNIOPE")
        Sql(sSql)

        ' Has no WHERE clause, so it overwrites NOMVMAE with NOMMAE on every row.
        sSql = "UPDATE MAE SET NOMVMAE = NOMMAE"
        Sql(sSql)
        '=====================================================================================================================================
        'UPDATE LAST VERSION IN BASE
        MiVersion = MiMenor
        ' Runs after all schema statements have been issued, so VERSION shows the new number only
        ' at the end. MiVersion is set just before it, so the next step in the chain starts from
        ' MiMenor.
        sSql = "UPDATE VERSION SET VER = '" & MiMenor & "'"
        Sql(sSql)

        Abriendo.Text = "Nueva versión " & MiMenor & " actualizada. PREPARANDO PLAN CONTABLE...Espere..."
        Application.DoEvents()

    End Sub
    ''' <summary>
    ''' Adds REFECDAC to DAC and two flag columns to OPE. Sets up the two image columns on OPE in a
    ''' way that differs by database type, then rebuilds the VI_CAC_DAC view on SQL Server.
    ''' </summary>
    Sub Version_517_518()

        Dim MiMayor As Integer
        Dim MiMenor As String
        Dim sSql As String

        'Renumerar VERSIÓN

        '=====================================================================================================================================
        '=====================================================================================================================================
        ' ACTUALIZAR BASE

        MiMayor = Val(Mid(MiVersion, 3, 3)) + 1
        MiMenor = Mid(MiVersion, 1, 2) & Format(MiMayor, "000")


        sSql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Sql(sSql)

        Depura("Actualizando versión " & MiVersion & " a " & MiMenor & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiMenor & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        '------------------------------------------------------------------------------------------------------------------------------------
        If Iniciando7 Then
            On Error Resume Next
        End If
        '------------------------------------------------------------------------------------------------------------------------------------

        'DAC refecdac
        sSql = Arregla_Sql("ALTER TABLE DAC ADD REFECDAC DATE")
        Sql(sSql)


        '=====================================================================================================================================
        'Intermedios
        sSql = Arregla_Sql("ALTER TABLE OPE ADD ISNOPE CHAR(1)")
        Sql(sSql)

        sSql = Arregla_Sql("ALTER TABLE OPE ADD ISNDNIOPE CHAR(1)")
        Sql(sSql)

        'ASOCIADO A OPER
        If SqlServer Then
            ' On SQL Server, drops IMADNI1OPE before re-adding it as IMAGE, then adds IMADNI2OPE
            ' as IMAGE.
            sSql = "ALTER TABLE OPE DROP COLUMN IMADNI1OPE"
            Sql(sSql)

            sSql = Arregla_Sql("ALTER TABLE OPE ADD IMADNI1OPE IMAGE")
            Sql(sSql)

            sSql = Arregla_Sql("ALTER TABLE OPE ADD IMADNI2OPE IMAGE")
            Sql(sSql)
        Else
            ' On other databases, drops IMADNI2OPE, then adds both image columns as OLEOBJECT.
            sSql = "ALTER TABLE OPE DROP COLUMN IMADNI2OPE"
            Sql(sSql)

            sSql = Arregla_Sql("ALTER TABLE OPE ADD IMADNI1OPE OLEOBJECT")
            Sql(sSql)

            sSql = Arregla_Sql("ALTER TABLE OPE ADD IMADNI2OPE OLEOBJECT")
            Sql(sSql)
        End If


        '------------------------------------------------------------------------------------------------------------------------------------------------
        If SqlServer Then
            'VISTAS BASE-ENC solo funciona para SQLserver
            Dim NomVista As String

            NomVista = "VI_CAC_DAC"

            ' Drops the view first because CREATE VIEW fails when a view of that name already
            ' exists. The SYSOBJECTS check with TYPE 'V' keeps the DROP from running when there is
            ' no view.
            sSql = "IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & NomVista & "' AND TYPE = 'V') DROP VIEW " & NomVista & " "
            Sql(sSql)

            ' Joins each CAC row to its DAC rows on three key pairs. A SELECT * view keeps the
            ' column list it had when created, so re-creating it after DAC gains columns makes
            ' them visible.
            sSql = "CREATE VIEW " & NomVista & " AS SELECT * FROM CAC INNER JOIN DAC ON CAC.DOCCAC = DAC.DOCDAC AND CAC.TIPCAC = DAC.TIPDAC AND CAC.NUMCAC = DAC.CDCDAC "
            Sql(sSql)
        End If


        '=====================================================================================================================================
        'UPDATE LAST VERSION IN BASE
        MiVersion = MiMenor
        sSql = "UPDATE VERSION SET VER = '" & MiMenor & "'"
        Sql(sSql)

        Abriendo.Text = "Nueva versión " & MiMenor & " actualizada"
        Application.DoEvents()

    End Sub
    ''' <summary>
    ''' Adds three columns to DAC and rebuilds VI_CAC_DAC so the view includes them. Then drops the
    ''' CONALMENV column that Version_515_516 adds to ENV.
    ''' </summary>
    Sub Version_516_517()

        Dim MiMayor As Integer
        Dim MiMenor As String
        Dim sSql As String

        'Renumerar VERSIÓN

        '=====================================================================================================================================
        '=====================================================================================================================================
        ' ACTUALIZAR BASE

        MiMayor = Val(Mid(MiVersion, 3, 3)) + 1
        MiMenor = Mid(MiVersion, 1, 2) & Format(MiMayor, "000")


        sSql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Sql(sSql)

        Depura("Actualizando versión " & MiVersion & " a " & MiMenor & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiMenor & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        '------------------------------------------------------------------------------------------------------------------------------------
        If Iniciando7 Then
            On Error Resume Next
        End If
        '=====================================================================================================================================
        'DAC 
        sSql = Arregla_Sql("ALTER TABLE DAC ADD RESONDAC CHAR(1)")
        Sql(sSql)
        sSql = Arregla_Sql("ALTER TABLE DAC ADD REHORDAC DECIMAL")
        Sql(sSql)
        sSql = Arregla_Sql("ALTER TABLE DAC ADD REUSUDAC CHAR(10)")
        Sql(sSql)
        '------------------------------------------------------------------------------------------------------------------------------------------------
        If SqlServer Then
            'VISTAS BASE-ENC solo funciona para SQLserver
            Dim NomVista As String

            NomVista = "VI_CAC_DAC"

            ' Rebuilt here after the three new DAC columns, for the same reason as in
            ' Version_517_518.
            sSql = "IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & NomVista & "' AND TYPE = 'V') DROP VIEW " & NomVista & " "
            Sql(sSql)

            sSql = "CREATE VIEW " & NomVista & " AS SELECT * FROM CAC INNER JOIN DAC ON CAC.DOCCAC = DAC.DOCDAC AND CAC.TIPCAC = DAC.TIPDAC AND CAC.NUMCAC = DAC.CDCDAC "
            Sql(sSql)
        End If

        '=====================================================================================================================================
        sSql = Arregla_Sql("ALTER TABLE ENV DROP COLUMN CONALMENV")
        Sql(sSql)

        '=====================================================================================================================================
        'intermedios

        'UPDATE LAST VERSION IN BASE
        MiVersion = MiMenor
        sSql = "UPDATE VERSION SET VER = '" & MiMenor & "'"
        Sql(sSql)

        Abriendo.Text = "Nueva versión " & MiMenor & " actualizada"
        Application.DoEvents()

    End Sub
    ''' <summary>
    ''' Adds the CONALMENV flag to ENV and fills it with 'N' on every existing row.
    ''' </summary>
    Sub Version_515_516()

        Dim MiMayor As Integer
        Dim MiMenor As String
        Dim sSql As String

        'Renumerar VERSIÓN

        '=====================================================================================================================================
        '=====================================================================================================================================
        ' ACTUALIZAR BASE

        MiMayor = Val(Mid(MiVersion, 3, 3)) + 1
        MiMenor = Mid(MiVersion, 1, 2) & Format(MiMayor, "000")


        sSql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Sql(sSql)

        Depura("Actualizando versión " & MiVersion & " a " & MiMenor & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiMenor & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        '------------------------------------------------------------------------------------------------------------------------------------
        If Iniciando7 Then
            On Error Resume Next
        End If
        '=====================================================================================================================================
        'ENV
        sSql = Arregla_Sql("ALTER TABLE ENV ADD CONALMENV CHAR(1)")
        Sql(sSql)
        ' The column is added just above without a default, so this UPDATE with no WHERE gives
        ' every existing row 'N'.
        sSql = Arregla_Sql("UPDATE ENV SET CONALMENV = 'N'")
        Sql(sSql)
        '=====================================================================================================================================
        'intermedios

        'UPDATE LAST VERSION IN BASE
        MiVersion = MiMenor
        ' Written last, as in the other steps, so VERSION leaves its X-marked value only after the
        ' ENV statements have been issued.
        sSql = "UPDATE VERSION SET VER = '" & MiMenor & "'"
        Sql(sSql)

        Abriendo.Text = "Nueva versión " & MiMenor & " actualizada"
        Application.DoEvents()

    End Sub

End Class
