' Two database upgrade steps, each moving the stored schema version forward by one. Each step
' follows the same frame: it marks the VERSION row with an "X" before the current version, shows
' progress on Abriendo, runs its DDL statements through Datos.Sql, and then writes the new version
' to both MiVersion and the VERSION row. Each step works out its target from MiVersion, so running
' Version_609_610 and then Version_610_611 moves the version two steps. Version_610_611 widens a
' group of key columns to CHAR(8). Indexes and foreign keys on those columns are dropped before
' the ALTER and rebuilt after it, with separate SqlServer and non-SqlServer paths.
Imports System.Data.SqlClient
Imports System.IO.Ports
Imports System.Management
Imports System.Security.Permissions

Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

    Public Sub Version_610_611()
        Dim nver As String
        ' Mid takes characters 3 to 5 as the version number. For example, "06610" gives 610 + 1 =
        ' 611, and nver becomes "06" & "611" = "06611". A non-numeric part gives Val = 0, so the
        ' result ends in "001".
        Dim xano As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        nver = Mid(MiVersion, 1, 2) & Format(xano, "000")
        ' The "X" prefix stays in VERSION until the final update at the end succeeds. If the step
        ' stops partway, the stored version is left with that marker.
        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & nver & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & nver & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        ' Errors are skipped only when Iniciando7 is set. Otherwise the first failing statement
        ' leaves the Sub, and the version is neither advanced nor has its "X" removed.
        If Iniciando7 Then
            On Error Resume Next
        End If

        Datos.Sql(Arregla_Sql("ALTER TABLE OPECC ALTER COLUMN CCOOPECC CHAR(8)"), "", False, True)

        Dim Lo_Hago As Boolean
        Lo_Hago = True
        ' ART is left unaltered when Se_Sustituye_Tabla reports it.
        If Se_Sustituye_Tabla("ART") Then
            Lo_Hago = False
        End If
        If Lo_Hago Then
            Datos.Sql(Arregla_Sql("ALTER TABLE ART ALTER COLUMN CCOART CHAR(8)"), "", False, True)
        End If

        Datos.Sql(Arregla_Sql("ALTER TABLE CMED ALTER COLUMN CCOCMED CHAR(8) NOT NULL"), "", False, True)

        ' I_DCOMES covers CCODCOMES, so it is removed before the column change and rebuilt with
        ' the same three columns just after. On SqlServer it is a primary key constraint; on the
        ' other engine it is a unique index.
        If SqlServer Then
            Datos.Sql("ALTER TABLE [DCOMES] DROP CONSTRAINT [I_DCOMES]", "", False, True)
        Else
            Datos.Sql("DROP INDEX [I_DCOMES] ON [DCOMES]", "", False, True)
        End If
        Datos.Sql(Arregla_Sql("ALTER TABLE DCOMES ALTER COLUMN CCODCOMES CHAR(8) NOT NULL"), "", False, True)
        If SqlServer Then
            Datos.Sql(Arregla_Sql("ALTER TABLE [DCOMES] WITH NOCHECK ADD CONSTRAINT [I_DCOMES] PRIMARY KEY CLUSTERED ([CCODCOMES],[FASDCOMES],[ANODCOMES]) ON [PRIMARY]"), "", False, True)
        Else
            Datos.Sql("CREATE UNIQUE INDEX [I_DCOMES] ON [DCOMES]([CCODCOMES],[FASDCOMES],[ANODCOMES])", "", False, True)
        End If

        ' The foreign key is removed only if OBJECT_ID finds it, so the statement doesn't fail
        ' when the constraint is already gone. This lets MAECCO's column be changed without the
        ' constraint in the way.
        If SqlServer Then Datos.Sql("IF OBJECT_ID('FK_MAECCO_DCO','F') IS NOT NULL ALTER TABLE MAECCO DROP CONSTRAINT FK_MAECCO_DCO", "", False, True)
        Datos.Sql(Arregla_Sql("ALTER TABLE MAECCO ALTER COLUMN CCOMAECCO CHAR(8) NOT NULL"), "", False, True)

        If SqlServer Then
            Datos.Sql("IF OBJECT_ID('FK_DASC_CCO','F') IS NOT NULL ALTER TABLE DASC DROP CONSTRAINT FK_DASC_CCO", "", False, True)
            Datos.Sql("IF OBJECT_ID('FK_DASC_DCO','F') IS NOT NULL ALTER TABLE DASC DROP CONSTRAINT FK_DASC_DCO", "", False, True)
        End If
        Datos.Sql(Arregla_Sql("ALTER TABLE DASC ALTER COLUMN CCODASC CHAR(8) NOT NULL"), "", False, True)

        If SqlServer Then
            Datos.Sql("IF OBJECT_ID('FK_DVCCO_DCO','F') IS NOT NULL ALTER TABLE DVCCO DROP CONSTRAINT FK_DVCCO_DCO", "", False, True)
        End If
        Datos.Sql(Arregla_Sql("ALTER TABLE DVCCO ALTER COLUMN CCODVCCO CHAR(8) NOT NULL"), "", False, True)

        ' On SqlServer this flag becomes True when any of DRC, DPC, DAC, DFC, DRP, DPP, DAP or DFP
        ' has more than 10000 rows. Each check runs only while no earlier table has passed the
        ' limit. On the other engine the flag stays False.
        Dim Bajo_Ordinateur As Boolean
        Bajo_Ordinateur = False
        If SqlServer Then
            If Not Bajo_Ordinateur Then
                If Datos.Sel("SELECT COUNT(*) FROM DRC").Tables(0).Rows(0).Item(0) > 10000 Then
                    Bajo_Ordinateur = True
                End If
            End If
            If Not Bajo_Ordinateur Then
                If Datos.Sel("SELECT COUNT(*) FROM DPC").Tables(0).Rows(0).Item(0) > 10000 Then
                    Bajo_Ordinateur = True
                End If
            End If
            If Not Bajo_Ordinateur Then
                If Datos.Sel("SELECT COUNT(*) FROM DAC").Tables(0).Rows(0).Item(0) > 10000 Then
                    Bajo_Ordinateur = True
                End If
            End If
            If Not Bajo_Ordinateur Then
                If Datos.Sel("SELECT COUNT(*) FROM DFC").Tables(0).Rows(0).Item(0) > 10000 Then
                    Bajo_Ordinateur = True
                End If
            End If
            If Not Bajo_Ordinateur Then
                If Datos.Sel("SELECT COUNT(*) FROM DRP").Tables(0).Rows(0).Item(0) > 10000 Then
                    Bajo_Ordinateur = True
                End If
            End If
            If Not Bajo_Ordinateur Then
                If Datos.Sel("SELECT COUNT(*) FROM DPP").Tables(0).Rows(0).Item(0) > 10000 Then
                    Bajo_Ordinateur = True
                End If
            End If
            If Not Bajo_Ordinateur Then
                If Datos.Sel("SELECT COUNT(*) FROM DAP").Tables(0).Rows(0).Item(0) > 10000 Then
                    Bajo_Ordinateur = True
                End If
            End If
            If Not Bajo_Ordinateur Then
                If Datos.Sel("SELECT COUNT(*) FROM DFP").Tables(0).Rows(0).Item(0) > 10000 Then
                    Bajo_Ordinateur = True
                End If
            End If
        End If

        ' The CCO and DCO indexes, and the foreign keys pointing at DCO, must go before CODCCO and
        ' CCODCO can be altered. Repeated drops are guarded by OBJECT_ID, so they do nothing when
        ' the constraint is already absent.
        If SqlServer Then
            Datos.Sql("DROP INDEX [CCO].[I_CCO]", "", False, True)
            Datos.Sql("DROP INDEX [DCO].[I_DCO]", "", False, True)
            Datos.Sql("IF OBJECT_ID('FK_DVCCO_DCO','F') IS NOT NULL ALTER TABLE DVCCO DROP CONSTRAINT FK_DVCCO_DCO", "", False, True)
            Datos.Sql("IF OBJECT_ID('FK_DASC_DCO','F') IS NOT NULL ALTER TABLE DASC DROP CONSTRAINT FK_DASC_DCO", "", False, True)
            Datos.Sql("IF OBJECT_ID('FK_MAECCO_DCO','F') IS NOT NULL ALTER TABLE MAECCO DROP CONSTRAINT FK_MAECCO_DCO", "", False, True)
        Else
            ' On the non-SqlServer path only I_DCO is dropped here, and I_CCO is left alone.
            Datos.Sql("DROP INDEX [I_DCO] ON [DCO]", "", False, True)
        End If

        Datos.Sql(Arregla_Sql("ALTER TABLE CCO ALTER COLUMN CODCCO CHAR(8) NOT NULL"), "", False, True)

        If SqlServer Then
            ' I_CCO is rebuilt only on SqlServer, matching the path where it was dropped.
            Datos.Sql("CREATE UNIQUE INDEX [I_CCO] ON [CCO]([CODCCO])", "", False, True)
            ' These eight foreign keys, from the detail tables to DCO, are dropped so that CCODCO
            ' can be altered.
            Datos.Sql("IF OBJECT_ID('FK_DRC_DCO','F') IS NOT NULL  ALTER TABLE DRC DROP CONSTRAINT FK_DRC_DCO", "", False, True)
            Datos.Sql("IF OBJECT_ID('FK_DPC_DCO','F') IS NOT NULL  ALTER TABLE DPC DROP CONSTRAINT FK_DPC_DCO", "", False, True)
            Datos.Sql("IF OBJECT_ID('FK_DAC_DCO','F') IS NOT NULL  ALTER TABLE DAC DROP CONSTRAINT FK_DAC_DCO", "", False, True)
            Datos.Sql("IF OBJECT_ID('FK_DFC_DCO','F') IS NOT NULL  ALTER TABLE DFC DROP CONSTRAINT FK_DFC_DCO", "", False, True)
            Datos.Sql("IF OBJECT_ID('FK_DRP_DCO','F') IS NOT NULL  ALTER TABLE DRP DROP CONSTRAINT FK_DRP_DCO", "", False, True)
            Datos.Sql("IF OBJECT_ID('FK_DPP_DCO','F') IS NOT NULL  ALTER TABLE DPP DROP CONSTRAINT FK_DPP_DCO ", "", False, True)
            Datos.Sql("IF OBJECT_ID('FK_DAP_DCO','F') IS NOT NULL  ALTER TABLE DAP DROP CONSTRAINT FK_DAP_DCO", "", False, True)
            Datos.Sql("IF OBJECT_ID('FK_DFP_DCO','F') IS NOT NULL  ALTER TABLE DFP DROP CONSTRAINT FK_DFP_DCO", "", False, True)
            ' I_DCO_CCOFAS includes CCODCO, so it is removed before the alter. It is recreated
            ' further down, behind a NOT EXISTS guard.
            Datos.Sql("IF EXISTS (SELECT NAME FROM SYSINDEXES WHERE NAME = 'I_DCO_CCOFAS') DROP INDEX DCO.I_DCO_CCOFAS", "", False, True)
        End If

        Datos.Sql(Arregla_Sql("ALTER TABLE DCO ALTER COLUMN CCODCO CHAR(8) NOT NULL"), "", False, True)
        ' I_DCO is rebuilt on both engines after CCODCO has been widened.
        Datos.Sql("CREATE UNIQUE INDEX [I_DCO] ON [DCO]([CCODCO],[LINDCO])", "", False, True)

        ' For a large SqlServer database, the eight detail-table column changes are skipped. On
        ' the other engine they always run.
        If Not Bajo_Ordinateur Then
            Datos.Sql(Arregla_Sql("ALTER TABLE DRC ALTER COLUMN CcoDrc CHAR(8)"), "", False, True)
            Datos.Sql(Arregla_Sql("ALTER TABLE DPC ALTER COLUMN CcoDpc CHAR(8)"), "", False, True)
            Datos.Sql(Arregla_Sql("ALTER TABLE DAC ALTER COLUMN CcoDac CHAR(8)"), "", False, True)
            Datos.Sql(Arregla_Sql("ALTER TABLE DFC ALTER COLUMN CcoDfc CHAR(8)"), "", False, True)
            Datos.Sql(Arregla_Sql("ALTER TABLE DRP ALTER COLUMN CcoDrp CHAR(8)"), "", False, True)
            Datos.Sql(Arregla_Sql("ALTER TABLE DPP ALTER COLUMN CcoDpp CHAR(8)"), "", False, True)
            Datos.Sql(Arregla_Sql("ALTER TABLE DAP ALTER COLUMN CcoDap CHAR(8)"), "", False, True)
            Datos.Sql(Arregla_Sql("ALTER TABLE DFP ALTER COLUMN CcoDfp CHAR(8)"), "", False, True)
        End If

        Datos.Sql(Arregla_Sql("ALTER TABLE DHO ALTER COLUMN CCODHO CHAR(8)"), "", False, True)
        Datos.Sql(Arregla_Sql("ALTER TABLE HOPE ALTER COLUMN CCOHOPE CHAR(8)"), "", False, True)


        ' The index is created only if it is missing, so running the statement again does nothing.
        If SqlServer Then
            Datos.Sql("IF NOT EXISTS (SELECT NAME FROM SYSINDEXES WHERE NAME = 'I_DCO_CCOFAS') CREATE UNIQUE INDEX [I_DCO_CCOFAS] ON [DCO]([CCODCO],[FASDCO])", "", False, True)
        End If

        Dim Q_Consulta As String

        Q_Consulta = "ALTER TABLE CAS ADD MODTESCAS CHAR(1)"
        Datos.Sql(Arregla_Sql(Q_Consulta), "", False, True)

        ' The flag is reset because it still holds the ART result.
        Lo_Hago = True
        If Se_Sustituye_Tabla("ARA") Then
            Lo_Hago = False
        End If
        ' Both ARA columns are added only when Se_Sustituye_Tabla does not report ARA.
        If Lo_Hago Then
            Q_Consulta = "ALTER TABLE ARA ADD PEH1ARA DECIMAL"
            Datos.Sql(Arregla_Sql(Q_Consulta), "", False, True)
            Q_Consulta = "ALTER TABLE ARA ADD PEH2ARA DECIMAL"
            Datos.Sql(Arregla_Sql(Q_Consulta), "", False, True)
        End If


        Datos.Sql(Arregla_Sql("ALTER TABLE CFA ADD HORCFA DECIMAL"), "", False, True)
        Datos.Sql(Arregla_Sql("ALTER TABLE CMO ADD HORCMO DECIMAL"), "", False, True)
        Datos.Sql(Arregla_Sql("ALTER TABLE DMO ADD HORDMO DECIMAL"), "", False, True)

        ' This runs after every column and index change above, and before the new version is
        ' recorded.
        Version8.Crea_Restricciones()


        ' When errors are being skipped, this point is reached even if some statements above
        ' failed. The version advances anyway.
        MiVersion = nver
        Datos.Sql("UPDATE VERSION SET VER = '" & nver & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & nver & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Adds columns to DES, CLI, DIE, VEI, MAQ and FAM. The framing around the changes is the same
    ''' as in Version_610_611: the "X" marker first and the version write-back last.
    ''' </summary>
    Public Sub Version_609_610()
        Dim nver As String
        Dim xano As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        nver = Mid(MiVersion, 1, 2) & Format(xano, "000")
        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & nver & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & nver & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If

        ' On SqlServer, existing DES rows get 0 because of the NOT NULL DEFAULT. On the other
        ' engine the column is added nullable, with no default.
        If SqlServer Then
            Datos.Sql(Arregla_Sql("ALTER TABLE DES ADD DCANDES DECIMAL NOT NULL DEFAULT 0"), "", False, True)
        Else
            Datos.Sql(Arregla_Sql("ALTER TABLE DES ADD DCANDES DECIMAL"), "", False, True)
        End If
        Datos.Sql(Arregla_Sql("ALTER TABLE CLI ADD EA3CLI VARCHAR(13)"), "", False, True)
        Datos.Sql(Arregla_Sql("ALTER TABLE CLI ADD EA4CLI VARCHAR(13)"), "", False, True)
        Datos.Sql(Arregla_Sql("ALTER TABLE DIE ADD EA3DIE VARCHAR(13)"), "", False, True)
        Datos.Sql(Arregla_Sql("ALTER TABLE DIE ADD EA4DIE VARCHAR(13)"), "", False, True)

        Datos.Sql(Arregla_Sql("ALTER TABLE VEI ADD SEGVEI MEMO"), "", False, True)
        Datos.Sql(Arregla_Sql("ALTER TABLE VEI ADD BASVEI VARCHAR(30)"), "", False, True)

        Datos.Sql(Arregla_Sql("ALTER TABLE MAQ ADD MODMAQ VARCHAR(35)"), "", False, True)
        Datos.Sql(Arregla_Sql("ALTER TABLE MAQ ADD FECMAQ DATE"), "", False, True)
        Datos.Sql(Arregla_Sql("ALTER TABLE MAQ ADD GARMAQ INTEGER"), "", False, True)
        Datos.Sql(Arregla_Sql("ALTER TABLE MAQ ADD FFGMAQ DATE"), "", False, True)

        ' Inside the outer SqlServer branch the inner test is always True, and inside the Else it
        ' is always False. So SqlServer gets IMAMAQ as IMAGE plus DTECMAQ, and the other engine
        ' gets IMAMAQ as OLEOBJECT without DTECMAQ. Both engines get ISNMAQ.
        If SqlServer Then
            Datos.Sql(Arregla_Sql("ALTER TABLE MAQ ADD ISNMAQ CHAR(1)"), "", False, True)
            If SqlServer Then
                Datos.Sql(Arregla_Sql("ALTER TABLE MAQ ADD IMAMAQ IMAGE"), "", False, True)
            Else
                Datos.Sql(Arregla_Sql("ALTER TABLE MAQ ADD IMAMAQ OLEOBJECT"), "", False, True)
            End If
            Datos.Sql(Arregla_Sql("ALTER TABLE MAQ ADD DTECMAQ MEMO"), "", False, True)
        Else
            Datos.Sql(Arregla_Sql("ALTER TABLE MAQ ADD ISNMAQ CHAR(1)"), "", False, True)
            If SqlServer Then
                Datos.Sql(Arregla_Sql("ALTER TABLE MAQ ADD IMAMAQ IMAGE"), "", False, True)
            Else
                Datos.Sql(Arregla_Sql("ALTER TABLE MAQ ADD IMAMAQ OLEOBJECT"), "", False, True)
            End If
        End If

        ' DTECFAM is added only on the non-SqlServer engine.
        If Not SqlServer Then
            Datos.Sql(Arregla_Sql("ALTER TABLE FAM ADD DTECFAM MEMO"), "", False, True)
        End If

        ' MiVersion is updated before the VERSION row. A step run after this one will therefore
        ' compute its target from nver.
        MiVersion = nver
        Datos.Sql("UPDATE VERSION SET VER = '" & nver & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & nver & " actualizada"
        Application.DoEvents()
    End Sub

End Class
