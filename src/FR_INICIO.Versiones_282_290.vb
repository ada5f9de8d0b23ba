' These are the upgrade steps that take the database from version 282 to 290, one method per step,
' all members of the partial FR_INICIO form. Each step has the same frame: it derives the next
' version from MiVersion, writes an X-prefixed copy of the current version into VERSION, logs the
' change and shows progress in Abriendo, runs its own statements through Sql, and then stores the
' new version in both MiVersion and VERSION. If a step stops before its last UPDATE, VERSION keeps
' the X-prefixed value. The steps must run in ascending order, because later steps use columns
' created by earlier ones: 288_289 alters the ARA columns added in 287_288, and 289_290 relies on
' LOTARA. The SqlServer flag chooses between SQL Server syntax and the syntax for the other
' engine.
Imports System.Data.OleDb
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Data.SqlClient
Imports System.Security.Cryptography
Imports SigPlusNET
Partial Public Class FR_INICIO
    Inherits Form

    ''' <summary>
    ''' Fills NULL lot columns with '' in ten detail tables, then copies UPCARL into ARA. All of
    ''' this work runs only when SqlServer is set.
    ''' </summary>
    Sub Version_289_290()
        Dim Nue As String
        ' The version string is split as two leading characters plus a three-digit counter. For
        ' example, with MiVersion "01289", Mid(…,3,3) gives "289", Num is 290 and Nue is "01290".
        ' Format "000" keeps the padding, so "01009" becomes "01010". A non-numeric counter makes
        ' Val return 0, so Num becomes 1.
        Dim Num As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        Nue = Mid(MiVersion, 1, 2) & Format(Num, "000")
        ' The X-prefixed marker is written before any change, so it stays in VERSION until the
        ' final UPDATE of this step succeeds.
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & Nue & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Nue & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        ' Errors are ignored only when Iniciando7 is true. In that case a statement that fails,
        ' for example because the change already exists, does not stop the remaining statements.
        ' Otherwise the error goes to the caller, and the X marker stays in VERSION.
        If Iniciando7 Then
            On Error Resume Next
        End If
        If SqlServer Then
            ' MsgBox is modal, so the upgrade does not start until the user closes this warning.
            MsgBox("*** AVISO *** Esta actualización conlleva la ampliación de muchos campos de la base de datos" & vbCr & "Espere a que termine y no la interrumpa en ningún caso. Puede tardar bastante tiempo")

            ' Each table's update trigger is disabled just around its NULL-to-'' backfill, so the
            ' bulk UPDATE does not fire it. It is re-enabled on the next line, so the three
            ' statements must stay together and in this order.
            Sql(Arregla_Sql("ALTER TABLE DRC DISABLE TRIGGER TR_DRC_UPD"), "", False, True)
            ' After this, lot values in DRC are '' instead of NULL. That matches the NOT NULL
            ' DEFAULT '' given to ARA.LOTARA in Version_287_288.
            Sql(Arregla_Sql("UPDATE DRC SET LOTDRC = '' WHERE LOTDRC IS NULL"), "", False, True)
            Sql(Arregla_Sql("ALTER TABLE DRC ENABLE TRIGGER TR_DRC_UPD"), "", False, True)
            Sql(Arregla_Sql("ALTER TABLE DPC DISABLE TRIGGER TR_DPC_UPD"), "", False, True)
            Sql(Arregla_Sql("UPDATE DPC SET LOTDPC = '' WHERE LOTDPC IS NULL"), "", False, True)
            Sql(Arregla_Sql("ALTER TABLE DPC ENABLE TRIGGER TR_DPC_UPD"), "", False, True)
            Sql(Arregla_Sql("ALTER TABLE DAC DISABLE TRIGGER TR_DAC_UPD"), "", False, True)
            Sql(Arregla_Sql("UPDATE DAC SET LOTDAC = '' WHERE LOTDAC IS NULL"), "", False, True)
            Sql(Arregla_Sql("ALTER TABLE DAC ENABLE TRIGGER TR_DAC_UPD"), "", False, True)
            Sql(Arregla_Sql("ALTER TABLE DFC DISABLE TRIGGER TR_DFC_UPD"), "", False, True)
            Sql(Arregla_Sql("UPDATE DFC SET LOTDFC = '' WHERE LOTDFC IS NULL"), "", False, True)
            Sql(Arregla_Sql("ALTER TABLE DFC ENABLE TRIGGER TR_DFC_UPD"), "", False, True)

            Sql(Arregla_Sql("ALTER TABLE DRP DISABLE TRIGGER TR_DRP_UPD"), "", False, True)
            Sql(Arregla_Sql("UPDATE DRP SET LOTDRP = '' WHERE LOTDRP IS NULL"), "", False, True)
            Sql(Arregla_Sql("ALTER TABLE DRP ENABLE TRIGGER TR_DRP_UPD"), "", False, True)
            Sql(Arregla_Sql("ALTER TABLE DPP DISABLE TRIGGER TR_DPP_UPD"), "", False, True)
            Sql(Arregla_Sql("UPDATE DPP SET LOTDPP = '' WHERE LOTDPP IS NULL"), "", False, True)
            Sql(Arregla_Sql("ALTER TABLE DPP ENABLE TRIGGER TR_DPP_UPD"), "", False, True)
            Sql(Arregla_Sql("ALTER TABLE DAP DISABLE TRIGGER TR_DAP_UPD"), "", False, True)
            Sql(Arregla_Sql("UPDATE DAP SET LOTDAP = '' WHERE LOTDAP IS NULL"), "", False, True)
            Sql(Arregla_Sql("ALTER TABLE DAP ENABLE TRIGGER TR_DAP_UPD"), "", False, True)
            Sql(Arregla_Sql("ALTER TABLE DFP DISABLE TRIGGER TR_DFP_UPD"), "", False, True)
            Sql(Arregla_Sql("UPDATE DFP SET LOTDFP = '' WHERE LOTDFP IS NULL"), "", False, True)
            Sql(Arregla_Sql("ALTER TABLE DFP ENABLE TRIGGER TR_DFP_UPD"), "", False, True)

            Sql(Arregla_Sql("ALTER TABLE DF1 DISABLE TRIGGER TR_DF1_UPD"), "", False, True)
            Sql(Arregla_Sql("UPDATE DF1 SET LOTDF1 = '' WHERE LOTDF1 IS NULL"), "", False, True)
            Sql(Arregla_Sql("ALTER TABLE DF1 ENABLE TRIGGER TR_DF1_UPD"), "", False, True)
            Sql(Arregla_Sql("ALTER TABLE DF2 DISABLE TRIGGER TR_DF2_UPD"), "", False, True)
            Sql(Arregla_Sql("UPDATE DF2 SET LOTDF2 = '' WHERE LOTDF2 IS NULL"), "", False, True)
            Sql(Arregla_Sql("ALTER TABLE DF2 ENABLE TRIGGER TR_DF2_UPD"), "", False, True)

            ' Rows are matched on article and lot. ISNULL treats a missing UPCARA as 0, so only
            ' empty or zero values are filled, and only from a positive UPCARL. For example,
            ' UPCARA NULL with UPCARL 12 becomes 12, while UPCARA 6 is kept.
            Sql(Arregla_Sql("UPDATE ARA SET UPCARA = UPCARL FROM ARA INNER JOIN ARL ON ARTARL = ARTARA AND LOTARL = LOTARA WHERE ISNULL(UPCARA, 0) = 0 And UPCARL > 0"), "", False, True)

        End If
        ' MiVersion is updated in memory before VERSION, so the next step computes its own Nue
        ' from this new value.
        MiVersion = Nue
        Sql("UPDATE VERSION SET VER = '" & Nue & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & Nue & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Re-declares as DECIMAL the four numeric ARA columns that Version_287_288 added. There is no
    ''' SqlServer branch here, so these statements run for both engines.
    ''' </summary>
    Sub Version_288_289()
        Dim Nue As String
        Dim Num As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        Nue = Mid(MiVersion, 1, 2) & Format(Num, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & Nue & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Nue & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If
        Sql(Arregla_Sql("ALTER TABLE ARA ALTER COLUMN HUMARA DECIMAL"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE ARA ALTER COLUMN TEMARA DECIMAL"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE ARA ALTER COLUMN UPCARA DECIMAL"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE ARA ALTER COLUMN CA2ARA DECIMAL"), "", False, True)
        MiVersion = Nue
        Sql("UPDATE VERSION SET VER = '" & Nue & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & Nue & " actualizada"
        Application.DoEvents()
    End Sub


    ''' <summary>
    ''' Adds lot tracking to ARA and DMO and adds further descriptive columns to ARA. It then
    ''' creates an ARA row for each ARL row that has a lot or movements and no ARA row yet.
    ''' </summary>
    Sub Version_287_288()
        Dim Nue As String
        Dim Num As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        Nue = Mid(MiVersion, 1, 2) & Format(Num, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & Nue & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Nue & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If
        If SqlServer Then
            MsgBox("*** AVISO *** Esta actualización conlleva la ampliación de muchos campos de la base de datos" & vbCr & "Espere a que termine y no la interrumpa en ningún caso. Puede tardar bastante tiempo")
        End If
        If SqlServer Then
            ' On SQL Server, NOT NULL DEFAULT '' fills the new column for existing rows. That is
            ' why no separate UPDATE is needed, unlike in the Else branch.
            Sql("ALTER TABLE ARA ADD LOTARA VARCHAR(20) NOT NULL DEFAULT ''", "", False, True)
            ' The clustered key is dropped and recreated with LOTARA added, so one article and
            ' warehouse can have a separate row for each lot. The constraint must be dropped
            ' first, because it cannot be re-added while it exists.
            Sql("ALTER TABLE ARA DROP CONSTRAINT I_ARA", "", False, True)
            Sql("ALTER TABLE [ARA] WITH NOCHECK ADD CONSTRAINT [I_ARA] PRIMARY KEY CLUSTERED ([ARTARA],[ALMARA],[LOTARA]) ON [PRIMARY]", "", False, True)
            Sql("ALTER TABLE DMO ADD LOTDMO VARCHAR(20) NOT NULL DEFAULT ''", "", False, True)

        Else
            ' Here the column is added without a default, so the next line sets '' explicitly. The
            ' unique index over the three columns then takes the place of the SQL Server primary
            ' key.
            Sql("ALTER TABLE ARA ADD LOTARA CHAR(20) NOT NULL", "", False, True)
            Sql("UPDATE ARA SET LOTARA = ''", "", False, True)
            Sql("DROP INDEX [I_ARA] ON [ARA]", "", False, True)
            Sql("CREATE UNIQUE INDEX [I_ARA] ON [ARA]([ARTARA],[ALMARA],[LOTARA])", "", False, True)
            Sql("ALTER TABLE DMO ADD LOTDMO CHAR(20) NOT NULL", "", False, True)
            Sql("UPDATE DMO SET LOTDMO = ''", "", False, True)
        End If
        ' These columns are added without a SqlServer branch, so the same statements run on both
        ' engines.
        Sql("ALTER TABLE ARA ADD GRUARA CHAR(10)", "", False, True)
        Sql("ALTER TABLE ARA ADD CADARA DATETIME", "", False, True)
        Sql("ALTER TABLE ARA ADD HUMARA DECIMAL", "", False, True)
        Sql("ALTER TABLE ARA ADD TEMARA DECIMAL", "", False, True)
        Sql("ALTER TABLE ARA ADD TE1ARA VARCHAR(35)", "", False, True)
        Sql("ALTER TABLE ARA ADD OB1ARA VARCHAR(65)", "", False, True)
        Sql("ALTER TABLE ARA ADD OB2ARA VARCHAR(65)", "", False, True)
        Sql("ALTER TABLE ARA ADD UPCARA DECIMAL", "", False, True)
        Sql("ALTER TABLE ARA ADD CA2ARA DECIMAL", "", False, True)

        Dim TAB As DataRow 'tabla ARL
        Dim TAB2 As DataRow 'tabla ARA

        Dim DSQL As DataSet
        ' Selects ARL rows that have a non-empty lot or a non-zero ENTARL or SALARL.
        DSQL = Sel("SELECT * FROM ARL WHERE LOTARL > '' OR ENTARL<>0 OR SALARL<>0 ", "", "", False, False, "", "", False)
        For Each TAB In DSQL.Tables(0).Rows
            ' Every new row uses the warehouse from Par("WAL"). The existence check on article,
            ' warehouse and lot keeps the insert from colliding with the new I_ARA key.
            If Not Existe_Ara(TAB("ARTARL"), Par("WAL"), TAB("LOTARL")) Then
                TAB2 = New_row("ARA")
                TAB2("ARTARA") = TAB("ARTARL")
                TAB2("ALMARA") = Par("WAL")
                TAB2("LOTARA") = TAB("LOTARL")
                TAB2("INIARA") = TAB("INIARL")
                TAB2("CADARA") = TAB("CADARL")
                TAB2("CA2ARA") = TAB("CA2ARL")
                ' QuitarNulos runs on the new row before Graba, so any field not copied from ARL
                ' is not left NULL when written.
                QuitarNulos(TAB2, True, False, "")
                Graba("ARA", TAB2, "A", "", False, "", "", "", "", "")
            End If
        Next

        MiVersion = Nue
        Sql("UPDATE VERSION SET VER = '" & Nue & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & Nue & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Creates table PRA. CODPRA is its only NOT NULL column, and it becomes the key in the
    ''' engine-specific statement below.
    ''' </summary>
    Sub Version_286_287()
        Dim Nue As String
        Dim Num As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        Nue = Mid(MiVersion, 1, 2) & Format(Num, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & Nue & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Nue & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If

        Dim Reco As String

        Reco = "CREATE TABLE PRA (CODPRA int NOT NULL ," &
            "ARIPRA varchar (15) ," &
            "ARFPRA varchar (15) ," &
            "FAIPRA int NULL ," &
            "FAFPRA int NULL ," &
            "PRIPRA int NULL ," &
            "PRFPRA int NULL ," &
            "DT1PRA decimal NULL ," &
            "DT2PRA decimal NULL ," &
            "DT3PRA decimal NULL ," &
            "NETPRA decimal NULL ," &
            "CAIPRA decimal NULL ," &
            "CAFPRA decimal NULL " &
            ")"
        Sql(Arregla_Sql(Reco), "", False, True)

        ' SQL Server gets a clustered primary key on CODPRA. The other engine gets a unique index
        ' with the same name.
        If SqlServer Then
            Sql("ALTER TABLE [PRA] WITH NOCHECK ADD CONSTRAINT [I_PRA] PRIMARY KEY CLUSTERED ([CODPRA]) ON [PRIMARY]", "", False, True)
        Else
            Sql("CREATE UNIQUE INDEX [I_PRA] ON [PRA]([CODPRA])", "", False, True)
        End If

        MiVersion = Nue
        Sql("UPDATE VERSION SET VER = '" & Nue & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & Nue & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' This step only bumps the version number and has no schema or data changes of its own.
    ''' </summary>
    Sub Version_285_286()
        Dim Nue As String
        Dim Num As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        Nue = Mid(MiVersion, 1, 2) & Format(Num, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & Nue & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Nue & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If
        MiVersion = Nue
        Sql("UPDATE VERSION SET VER = '" & Nue & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & Nue & " actualizada"
        Application.DoEvents()
    End Sub


    ''' <summary>
    ''' Makes sure bank code COM exists and adds column CODENVART to ART.
    ''' </summary>
    Sub Version_284_285()
        Dim Nue As String
        Dim Num As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        Nue = Mid(MiVersion, 1, 2) & Format(Num, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & Nue & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Nue & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If

        Dim Reco As String
        Dim DSQL As DataSet
        Dim TAB As DataRow

        ' The BCO row is inserted only when the SELECT returns no rows, so running this step again
        ' does not add a second COM bank.
        DSQL = Sel("SELECT * FROM BCO WHERE CODBCO = 'COM'", "", "", False, False, "", "", False)
        If DSQL.Tables(0).Rows.Count = 0 Then
            TAB = New_row("BCO")
            TAB("CODBCO") = "COM"
            TAB("NOMBCO") = "COMPENSACIÓN TICKETS TPV"
            TAB("SUFBCO") = "000"
            QuitarNulos(TAB, True, False, "")
            Graba("BCO", TAB, "", "", False, "", "", "", "", "")
        End If

        Reco = "ALTER TABLE ART ADD CODENVART VARCHAR(15)"
        Sql(Arregla_Sql(Reco), "", False, True)

        MiVersion = Nue
        Sql("UPDATE VERSION SET VER = '" & Nue & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & Nue & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Re-declares INM.ANOINM as DECIMAL.
    ''' </summary>
    Sub Version_283_284()
        Dim Nue As String
        Dim Num As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        Nue = Mid(MiVersion, 1, 2) & Format(Num, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & Nue & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Nue & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If
        Dim Reco As String

        Reco = "ALTER TABLE INM ALTER COLUMN ANOINM DECIMAL"
        Sql(Arregla_Sql(Reco), "", False, True)

        MiVersion = Nue
        Sql("UPDATE VERSION SET VER = '" & Nue & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & Nue & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds the one-character column FACSCAC to CAC.
    ''' </summary>
    Sub Version_282_283()
        Dim Nue As String
        Dim Num As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        Nue = Mid(MiVersion, 1, 2) & Format(Num, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & Nue & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Nue & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If

        Dim Reco As String

        Reco = "ALTER TABLE CAC ADD FACSCAC CHAR(1)"
        Sql(Arregla_Sql(Reco), "", False, True)

        MiVersion = Nue
        Sql("UPDATE VERSION SET VER = '" & Nue & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & Nue & " actualizada"
        Application.DoEvents()
    End Sub

End Class
