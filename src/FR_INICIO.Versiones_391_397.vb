' Upgrades the application's database schema and settings one version step at a time, with each
' method moving the stored version from 391 up to 397 by one step. Every method follows the same
' pattern. It derives the next version from the shared MiVersion, stamps the VERSION row with an
' "X" prefix while it works, and shows progress on Abriendo. It then applies its DDL or data
' changes and finally writes the new version back to both VERSION and MiVersion. The target is
' computed from the current MiVersion, not from the method name, so the methods must run in
' ascending order.
Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

#Region "Versiones 3"

#Region "Versión 3.95 3.96"
    Sub Version_396_397()

        Dim MiInde3 As String
        ' Mid takes characters 3–5 as the step number and keeps the first two as a prefix. For a
        ' value like "03396", "396" becomes 397 and the result is "03" + "397" = "03397".
        Dim MiInd As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        MiInde3 = Mid(MiVersion, 1, 2) + Format(MiInd, "000")
        ' The "X" prefix stays in VER until the final update at the end of the method. If the
        ' method stops early, the database is left visibly marked as mid-upgrade from this
        ' version.
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
        Depura("Actualizando versión " & MiVersion & " a " & MiInde3 & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiInde3 & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        ' DoEvents lets the form repaint the label and cursor before the blocking SQL calls that
        ' follow.
        Application.DoEvents()

        ' When Iniciando7 is true, any failing statement below is skipped and the method still
        ' reaches the version write. When it is false, an error leaves the method with VER still
        ' carrying the "X" mark.
        If Iniciando7 Then On Error Resume Next
        '3.97

        Sql("INSERT INTO PAR (CODPAR,USUPAR,VALPAR,NOMPAR) VALUES ('DEFFP1CLI','XTODOS','','Valor defecto para Forma pago alternativa (FP1CLI)')")

        ' Only these installations get '1' as the default. Everyone else keeps the empty value
        ' inserted just above.
        If Empresa("CELDA") Or Empresa("PROFESA") Or Empresa("CCH0") Or Par("PORTA") = "S" Then
            Sql("UPDATE PAR SET VALPAR = '1' WHERE CODPAR = 'DEFFP1CLI'")
        End If


        If Par("PORTA") = "S" Then
            ' These five configuration entries are changed only when PORTA is "S", all for XTODOS
            ' with the "PON" argument.
            Modifica_CfgPre("XTODOS", "FRM.M-CPC.CFOFRM", "", "", "", "", "PON", "")
            Modifica_CfgPre("XTODOS", "LIS.M-CRC.DRC.ULTLIS", "DT2DRC", "", "", "", "PON", "")
            Modifica_CfgPre("XTODOS", "LIS.M-CPC.DPC.ULTLIS", "DT2DPC", "", "", "", "PON", "")
            Modifica_CfgPre("XTODOS", "LIS.M-CAC.DAC.ULTLIS", "DT2DAC", "", "", "", "PON", "")
            Modifica_CfgPre("XTODOS", "LIS.M-CFC.DFC.ULTLIS", "DT2DFC", "", "", "", "PON", "")

        End If


        Dim miSql As String

        ' SQL Server needs a default to add a NOT NULL column to a table that already holds rows,
        ' so existing DMED lines get ''. The other engine adds a nullable column instead.
        If SqlServer Then
            miSql = "ALTER TABLE DMED ADD SU1DMED CHAR(4) NOT NULL DEFAULT ''"
            Sql(Arregla_Sql(miSql))
        Else
            miSql = "ALTER TABLE DMED ADD SU1DMED CHAR(4)"
            Sql(Arregla_Sql(miSql))
        End If


        miSql = "CREATE TABLE SUDMED ( CODSUDMED CHAR(4) NOT NULL ,  NOMSUDMED CHAR(50) )  "
        Sql(Arregla_Sql(miSql))
        ' Key creation differs by engine: SQL Server gets a clustered primary key, the other
        ' engine a unique index. Either way CODSUDMED values cannot repeat.
        If SqlServer Then
            Sql("ALTER TABLE [SUDMED] WITH NOCHECK ADD CONSTRAINT [I_SUDMED] PRIMARY KEY CLUSTERED ([CODSUDMED]) ON [PRIMARY]")
        Else
            Sql("CREATE UNIQUE INDEX [I_SUDMED] ON [SUDMED]([CODSUDMED])")
        End If


        miSql = "CREATE TABLE SU1MED ( CODSU1MED CHAR(4) NOT NULL ,  NOMSU1MED CHAR(50) )  "
        Sql(Arregla_Sql(miSql))
        If SqlServer Then
            Sql("ALTER TABLE [SU1MED] WITH NOCHECK ADD CONSTRAINT [I_SU1MED] PRIMARY KEY CLUSTERED ([CODSU1MED]) ON [PRIMARY]")
        Else
            Sql("CREATE UNIQUE INDEX [I_SU1MED] ON [SU1MED]([CODSU1MED])")
        End If

        ' MiVersion is updated here because the next method in the chain derives its own target
        ' from it.
        MiVersion = MiInde3
        Sql("UPDATE VERSION SET VER = '" & MiInde3 & "'")
        Abriendo.Text = "Nueva versión " & MiInde3 & " actualizada"
        Application.DoEvents()

    End Sub

    Sub Version_395_396()

        Dim MiInde3 As String
        Dim MiInd As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        MiInde3 = Mid(MiVersion, 1, 2) + Format(MiInd, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
        Depura("Actualizando versión " & MiVersion & " a " & MiInde3 & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiInde3 & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        Dim miSql As String
        If SqlServer Then
            ' Same dialect split as the other column additions: existing rows get 0 on SQL Server
            ' and stay null elsewhere.
            miSql = "ALTER TABLE DMED ADD PREDMED DECIMAL NOT NULL DEFAULT 0"
            Sql(Arregla_Sql(miSql))
        Else
            miSql = "ALTER TABLE DMED ADD PREDMED DECIMAL"
            Sql(Arregla_Sql(miSql))
        End If

        MiVersion = MiInde3
        Sql("UPDATE VERSION SET VER = '" & MiInde3 & "'")
        Abriendo.Text = "Nueva versión " & MiInde3 & " actualizada"
        Application.DoEvents()

    End Sub

    Sub Version_394_395()

        Dim MiInde3 As String
        Dim MiInd As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        MiInde3 = Mid(MiVersion, 1, 2) + Format(MiInd, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
        Depura("Actualizando versión " & MiVersion & " a " & MiInde3 & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiInde3 & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        Dim miSql As String
        ' Redefines the type of DESCCO in place as VARCHAR(50).
        miSql = "ALTER TABLE CCO ALTER COLUMN DESCCO VARCHAR(50)"
        Sql(Arregla_Sql(miSql))

        MiVersion = MiInde3
        Sql("UPDATE VERSION SET VER = '" & MiInde3 & "'")
        Abriendo.Text = "Nueva versión " & MiInde3 & " actualizada"
        Application.DoEvents()

    End Sub

    Sub Version_393_394()

        Dim MiInde3 As String
        Dim MiInd As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        MiInde3 = Mid(MiVersion, 1, 2) + Format(MiInd, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
        Depura("Actualizando versión " & MiVersion & " a " & MiInde3 & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiInde3 & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        ' Only SQL Server databases are altered here. Other engines skip the block but still have
        ' their version advanced below.
        If SqlServer Then

            Dim WHacerlo As Boolean = True
            ' If table substitution is active and ART is among the substituted tables, the column
            ' changes are not applied to it.
            If Haz_Susti_Tablas Then
                If Se_Sustituye_Tabla("ART") Then WHacerlo = False
            End If
            If WHacerlo Then
                ' Nulls must be replaced before the columns become NOT NULL, or SQL Server rejects
                ' the ALTER. Each null unit value becomes 1.
                Sql("UPDATE ART SET UNCART = ISNULL(UNCART,1), UNPART = ISNULL(UNPART,1), UNMART = ISNULL(UNMART,1)")

                Dim miSql As String
                miSql = "ALTER TABLE ART ALTER COLUMN UNCART DECIMAL NOT NULL"
                Sql(Arregla_Sql(miSql))
                miSql = "ALTER TABLE ART ALTER COLUMN UNPART DECIMAL NOT NULL"
                Sql(Arregla_Sql(miSql))

                miSql = "ALTER TABLE ART ALTER COLUMN UNMART DECIMAL NOT NULL"
                Sql(Arregla_Sql(miSql))
            End If
        End If

        MiVersion = MiInde3
        Sql("UPDATE VERSION SET VER = '" & MiInde3 & "'")
        Abriendo.Text = "Nueva versión " & MiInde3 & " actualizada"
        Application.DoEvents()

    End Sub

    Sub Version_392_393()

        Dim miInde3 As String
        Dim MiInd As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        miInde3 = Mid(MiVersion, 1, 2) + Format(MiInd, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
        Depura("Actualizando versión " & MiVersion & " a " & miInde3 & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & miInde3 & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        Dim miSql As String
        miSql = "ALTER TABLE CCO ADD CLICCO INTEGER"
        Sql(Arregla_Sql(miSql))
        miSql = "ALTER TABLE CCO ADD ESTCCO CHAR(1)"
        Sql(Arregla_Sql(miSql))

        ' CMED is keyed by NUMCMED alone. Later steps only add to DMED, so this step must run
        ' before 395 and 396.
        miSql = "CREATE TABLE CMED ( NUMCMED INTEGER NOT NULL ,  CCOCMED CHAR(4) NOT NULL ,  FECCMED DATE NOT NULL ,  ESTCMED CHAR(1) NOT NULL ,  VA0CMED CHAR(3) ,  VA1CMED CHAR(1) ,  VA2CMED INTEGER ,  OBSCMED MEMO )  "
        Sql(Arregla_Sql(miSql))
        If SqlServer Then
            Sql("ALTER TABLE [CMED] WITH NOCHECK ADD CONSTRAINT [I_CMED] PRIMARY KEY CLUSTERED ([NUMCMED]) ON [PRIMARY]")
        Else
            Sql("CREATE UNIQUE INDEX [I_CMED] ON [CMED]([NUMCMED])")
        End If

        ' DMED uses the composite key NUMDMED + LINDMED, so one NUMDMED can have many lines that
        ' differ by LINDMED.
        miSql = "CREATE TABLE DMED ( NUMDMED INTEGER NOT NULL ,  LINDMED INTEGER NOT NULL ,  OPEDMED INTEGER NOT NULL ,  FASDMED CHAR(4) NOT NULL ,  SUBDMED CHAR(4) NOT NULL ,  ARTDMED VARCHAR(15) NOT NULL ,  DIXDMED DECIMAL NOT NULL ,  DIYDMED DECIMAL NOT NULL ,  DIZDMED DECIMAL NOT NULL ,  PORDMED DECIMAL NOT NULL ,  CANDMED DECIMAL NOT NULL )  "
        Sql(Arregla_Sql(miSql))
        If SqlServer Then
            Sql("ALTER TABLE [DMED] WITH NOCHECK ADD CONSTRAINT [I_DMED] PRIMARY KEY CLUSTERED ([NUMDMED],[LINDMED]) ON [PRIMARY]")
        Else
            Sql("CREATE UNIQUE INDEX [I_DMED] ON [DMED]([NUMDMED],[LINDMED])")
        End If

        MiVersion = miInde3
        Sql("UPDATE VERSION SET VER = '" & miInde3 & "'")
        Abriendo.Text = "Nueva versión " & miInde3 & " actualizada"
        Application.DoEvents()

    End Sub

    Sub Version_391_392()

        Dim miInde3 As String
        Dim MiInd As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        miInde3 = Mid(MiVersion, 1, 2) + Format(MiInd, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
        Depura("Actualizando versión " & MiVersion & " a " & miInde3 & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & miInde3 & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        ' The LIKE filter means a row is fetched only if EN3CFGTRA already contains "ENVIADO".
        ' Otherwise the table is empty and nothing is rewritten.
        Dim tCfg As DataSet = Sel("SELECT * FROM CFGTRA WHERE CODCFGTRA = 'TIE-CEN-CPC' AND EN3CFGTRA LIKE '%ENVIADO%' ")
        ' Only the first returned row is changed and saved through Graba. With zero rows, the step
        ' still advances the version.
        If tCfg.Tables(0).Rows.Count > 0 Then
            tCfg.Tables(0).Rows(0)("EN3CFGTRA") = "'SELECT !P-ERDATOSCPC FROM CPC WHERE NRECPC <> 'XENVIADO'"
            Graba("CFGTRA", tCfg.Tables(0).Rows(0))
        End If


        MiVersion = miInde3
        Sql("UPDATE VERSION SET VER = '" & miInde3 & "'")
        Abriendo.Text = "Nueva versión " & miInde3 & " actualizada"
        Application.DoEvents()

    End Sub
#End Region

#End Region

End Class
