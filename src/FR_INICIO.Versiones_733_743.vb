' Schema upgrade steps that each move the database one version forward (733 to 734 up to 742 to
' 743) by running statements through Sql and then recording the new version. Every step follows
' the same sequence: derive the next version from MiVersion, store "X" plus the old version in
' VERSION, log with Depura and show progress in Abriendo, optionally switch to On Error Resume
' Next when Iniciando7 is set, apply its changes (often split on SqlServer), then assign MiVersion
' and write the new version. Because each step computes its target from the shared MiVersion and
' some steps rework what an earlier one added (PROCO1, FANI), they have to run in ascending order,
' one after another.
Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

    Sub Version_742_743()

        Dim MiNvaVersion As String
        Dim Valor As Integer

        ' The next number comes from characters 3 to 5 of MiVersion, and the first two characters
        ' are kept as they are. For example, "01742" gives Mid "742", so Valor is 743 and
        ' MiNvaVersion is "01743". Anything after the fifth character is dropped. A non-numeric
        ' slice makes Val return 0, which gives "001". A Valor of 1000 formats as "1000" and makes
        ' the string one character longer.
        Valor = CInt(Val(Mid(MiVersion, 3, 3)) + 1)
        MiNvaVersion = Mid(MiVersion, 1, 2) & Format(Valor, "000")

        ' VERSION holds "X" plus the old version from here until the final update replaces it. If
        ' the step stops partway, the row keeps this marked value rather than either real version.
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & MiNvaVersion & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNvaVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        ' Lets the form repaint the label and the wait cursor before the SQL work, which can take
        ' a while.
        Application.DoEvents()
        'No se puede poner en caso de error porque si no, no actualizan la version
        If Iniciando7 Then
            ' Once set, this applies to the rest of the sub, so a failing statement is skipped and
            ' the version is still advanced. When Iniciando7 is false, an error raised here leaves
            ' the sub before MiVersion and VERSION are updated.
            On Error Resume Next
        End If

        If SqlServer Then
            ' TR_COB_UPD is turned off only for the bulk backfill so it does not fire on these
            ' rows, and it is turned back on straight after.
            Sql("ALTER TABLE COB DISABLE TRIGGER TR_COB_UPD", "", False, True)
            ' The backfill copies FECCOB into HOYCOB only for COB rows that match a CAR row on all
            ' four keys, that have no HOYCOB yet and that have a FECCOB. Rows without a CAR match
            ' are left alone. Running it again changes nothing, because filled rows no longer pass
            ' the IS NULL test.
            Sql("UPDATE COB SET HOYCOB = FECCOB FROM COB INNER JOIN CAR ON DOCCOB = DOCCAR AND TIPCOB = TIPCAR AND CDCCOB = CDCCAR AND NRCCOB = NRCCAR WHERE HOYCOB IS NULL AND NOT FECCOB IS NULL", "", False, True)
            Sql("ALTER TABLE COB ENABLE TRIGGER TR_COB_UPD", "", False, True)

            Sql("ALTER TABLE PAG DISABLE TRIGGER TR_PAG_UPD", "", False, True)
            ' Uses the same backfill and trigger bracketing for PAG, matched to CPR on document,
            ' type, CDP and NRC.
            Sql("UPDATE PAG SET HOYPAG = FECPAG FROM PAG INNER JOIN CPR ON DOCPAG = DOCCPR AND TIPPAG = TIPCPR AND CDPPAG = CDPCPR AND NRCPAG = NRCCPR WHERE HOYPAG IS NULL AND NOT FECPAG IS NULL", "", False, True)
            Sql("ALTER TABLE PAG ENABLE TRIGGER TR_PAG_UPD", "", False, True)
        End If

        ' MiVersion is advanced before the next step in the chain runs, so that step reads 743 as
        ' its starting point.
        MiVersion = MiNvaVersion

        ' Replaces the "X" marker with the new version, which marks the step as complete.
        Sql("UPDATE VERSION SET VER = '" & MiNvaVersion & "'", "", False, True)

        Abriendo.Text = "Nueva versión " & MiNvaVersion & " actualizada"

        Application.DoEvents()

    End Sub

    Sub Version_741_742()

        Dim MiNvaVersion As String
        Dim Valor As Integer
        Dim SS1, SS2 As String

        Valor = CInt(Val(Mid(MiVersion, 3, 3)) + 1)
        MiNvaVersion = Mid(MiVersion, 1, 2) & Format(Valor, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & MiNvaVersion & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNvaVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        'No se puede poner en caso de error porque si no, no actualizan la version
        If Iniciando7 Then
            On Error Resume Next
        End If

        ' Dropping FANI discards every row in it, including the XCODFANI column added by
        ' Version_735_736, because the table is rebuilt from scratch below.
        Sql(Arregla_Sql("DROP TABLE FANI"), "", False, True)
        ' CROFANI is the only NOT NULL column, which lets it serve as the key created further
        ' down.
        SS1 = "CREATE TABLE FANI ("
        SS1 += " CROFANI VARCHAR(20) NOT NULL , "
        SS1 += " FICFANI INTEGER , "
        SS1 += " PNAFANI INTEGER , "
        SS1 += " PCRFANI INTEGER , "
        SS1 += " PSAFANI INTEGER , "
        SS1 += " PDEFANI INTEGER , "
        SS1 += " PPRFANI INTEGER , "
        SS1 += " RSISFANI VARCHAR(20) , "
        SS1 += " RSIDFANI VARCHAR(20) , "
        SS1 += " CATFANI INTEGER , "
        SS1 += " RAZFANI INTEGER , "
        SS1 += " FSAFANI DATE , "
        SS1 += " EDAFANI INTEGER , "
        SS1 += " SEXFANI CHAR(1) , "
        SS1 += " OBSFANI VARCHAR(25) , "
        SS1 += " FNAFANI DATE , "
        SS1 += " FDEFANI DATE , "
        SS1 += " LOTFANI VARCHAR(20) , "
        SS1 += " PESFANI DECIMAL )"

        ' The CREATE and the DROP both go through Arregla_Sql. The key and trigger statements
        ' below are sent exactly as written.
        Sql(Arregla_Sql(SS1), "", False, True)

        ' SQL Server gets a clustered primary key named I_FANI. Other engines get a unique index
        ' with the same name on the same column.
        If SqlServer Then
            Sql("ALTER TABLE [FANI] WITH NOCHECK ADD CONSTRAINT [I_FANI] PRIMARY KEY CLUSTERED ([CROFANI]) ON [PRIMARY]", "", False, True)
        Else
            Sql("CREATE UNIQUE INDEX [I_FANI] ON [FANI]([CROFANI])", "", False, True)
        End If

        ' Removes any TR_FANI left from before. The SYSOBJECTS test means DROP TRIGGER runs only
        ' when the trigger exists, and no replacement trigger is created here.
        If SqlServer Then
            SS2 = "TR_FANI"
            Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & SS2 & "' AND TYPE = 'TR') DROP TRIGGER " & SS2, "", False, True)
        End If

        MiVersion = MiNvaVersion

        Sql("UPDATE VERSION SET VER = '" & MiNvaVersion & "'", "", False, True)

        Abriendo.Text = "Nueva versión " & MiNvaVersion & " actualizada"

        Application.DoEvents()

    End Sub

    Sub Version_740_741()

        Dim MiNvaVersion As String
        Dim Valor As Integer
        Dim SS1 As String

        Valor = CInt(Val(Mid(MiVersion, 3, 3)) + 1)
        MiNvaVersion = Mid(MiVersion, 1, 2) & Format(Valor, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiNvaVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNvaVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        'No se puede poner en caso de error porque si no, no actualizan la version
        If Iniciando7 Then
            On Error Resume Next
        End If

        If SqlServer Then
            ' The PRM trigger is rebuilt unless Haz_Susti_Tablas is set and Se_Sustituye_Tabla
            ' reports PRM, in which case this step leaves it alone.
            Dim refrescar As Boolean = True
            If Haz_Susti_Tablas Then
                If Se_Sustituye_Tabla("PRM") Then refrescar = False
            End If
            If refrescar Then
                SS1 = "TR_PRM_UPD"
                ' The old trigger is dropped first because CREATE TRIGGER fails when the name is
                ' already taken.
                Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & SS1 & "' AND TYPE = 'TR') DROP TRIGGER " & SS1 & " ", "", False, True)
                ' When parameter CALCPVP is 'S' and PREPRM was among the updated columns, six
                ' UPDATEs recompute PV1ART to PV6ART through FN_MARGEN for ART rows joined on
                ' ARTPRM = CODART and PROPRM = PROART, and a null PREPRM is passed as 0. Each tier
                ' is recomputed when either its own MGnART or the MGn parameter lies strictly
                ' between 0 and 999.99. For example, MG2ART = 0 with MG2 = '30' still recalculates
                ' PV2ART. The casts to DECIMAL have scale 0, so fractional parameter values are
                ' rounded before they are compared.
                Sql("CREATE TRIGGER " & SS1 & " ON PRM FOR UPDATE AS " _
                & " SET NOCOUNT ON " _
                & " IF DBO.FN_PAR('CALCPVP') = 'S' AND (UPDATE(PREPRM)) " _
                & "   UPDATE ART SET PV1ART = DBO.FN_MARGEN ('1', MG1ART, UPCART, ISNULL(INSERTED.PREPRM,0), IVAART, PV1ART, PROART, CODART, REDART, PV1ART) " _
                & "       FROM ART INNER JOIN INSERTED ON INSERTED.ARTPRM = ART.CODART AND INSERTED.PROPRM = ART.PROART " _
                & "      WHERE (MG1ART > 0 AND MG1ART < 999.99) OR (CAST(DBO.FN_PAR('MG1') AS DECIMAL) > 0 AND CAST(DBO.FN_PAR('MG1') AS DECIMAL) < 999.99)" & " " _
                & "IF DBO.FN_PAR('CALCPVP') = 'S' AND (UPDATE(PREPRM)) " _
                & "   UPDATE ART SET PV2ART = DBO.FN_MARGEN ('2', MG2ART, UPCART, ISNULL(INSERTED.PREPRM,0), IVAART, PV2ART, PROART, CODART, REDART, PV2ART) " _
                & "       FROM ART INNER JOIN INSERTED ON INSERTED.ARTPRM = ART.CODART AND INSERTED.PROPRM = ART.PROART " _
                & "      WHERE (MG2ART > 0 AND MG2ART < 999.99) OR (CAST(DBO.FN_PAR('MG2') AS DECIMAL) > 0 AND CAST(DBO.FN_PAR('MG2') AS DECIMAL) < 999.99)" & " " _
                & "IF DBO.FN_PAR('CALCPVP') = 'S' AND (UPDATE(PREPRM)) " _
                & "   UPDATE ART SET PV3ART = DBO.FN_MARGEN ('3', MG3ART, UPCART, ISNULL(INSERTED.PREPRM,0), IVAART, PV3ART, PROART, CODART, REDART, PV3ART) " _
                & "       FROM ART INNER JOIN INSERTED ON INSERTED.ARTPRM = ART.CODART AND INSERTED.PROPRM = ART.PROART " _
                & "      WHERE (MG3ART > 0 AND MG3ART < 999.99) OR (CAST(DBO.FN_PAR('MG3') AS DECIMAL) > 0 AND CAST(DBO.FN_PAR('MG3') AS DECIMAL) < 999.99)" & " " _
                & "IF DBO.FN_PAR('CALCPVP') = 'S' AND (UPDATE(PREPRM)) " _
                & "   UPDATE ART SET PV4ART = DBO.FN_MARGEN ('4', MG4ART, UPCART, ISNULL(INSERTED.PREPRM,0), IVAART, PV4ART, PROART, CODART, REDART, PV4ART) " _
                & "       FROM ART INNER JOIN INSERTED ON INSERTED.ARTPRM = ART.CODART AND INSERTED.PROPRM = ART.PROART " _
                & "      WHERE (MG4ART > 0 AND MG4ART < 999.99) OR (CAST(DBO.FN_PAR('MG4') AS DECIMAL) > 0 AND CAST(DBO.FN_PAR('MG4') AS DECIMAL) < 999.99)" & " " _
                & "IF DBO.FN_PAR('CALCPVP') = 'S' AND (UPDATE(PREPRM)) " _
                & "   UPDATE ART SET PV5ART = DBO.FN_MARGEN ('5', MG5ART, UPCART, ISNULL(INSERTED.PREPRM,0), IVAART, PV5ART, PROART, CODART, REDART, PV5ART) " _
                & "       FROM ART INNER JOIN INSERTED ON INSERTED.ARTPRM = ART.CODART AND INSERTED.PROPRM = ART.PROART " _
                & "      WHERE (MG5ART > 0 AND MG5ART < 999.99) OR (CAST(DBO.FN_PAR('MG5') AS DECIMAL) > 0 AND CAST(DBO.FN_PAR('MG5') AS DECIMAL) < 999.99)" & " " _
                & "IF DBO.FN_PAR('CALCPVP') = 'S' AND (UPDATE(PREPRM)) " _
                & "   UPDATE ART SET PV6ART = DBO.FN_MARGEN ('6', MG6ART, UPCART, ISNULL(INSERTED.PREPRM,0), IVAART, PV6ART, PROART, CODART, REDART, PV6ART) " _
                & "       FROM ART INNER JOIN INSERTED ON INSERTED.ARTPRM = ART.CODART AND INSERTED.PROPRM = ART.PROART " _
                & "      WHERE (MG6ART > 0 AND MG6ART < 999.99) OR (CAST(DBO.FN_PAR('MG6') AS DECIMAL) > 0 AND CAST(DBO.FN_PAR('MG6') AS DECIMAL) < 999.99) " & "  ", "", False, True)
            End If
        End If

        MiVersion = MiNvaVersion
        Sql("UPDATE VERSION SET VER = '" & MiNvaVersion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & MiNvaVersion & " actualizada"

        Application.DoEvents()

    End Sub

    Sub Version_739_740()

        Dim MiNvaVersion As String
        Dim Valor As Integer
        Dim SS1 As String

        Valor = CInt(Val(Mid(MiVersion, 3, 3)) + 1)
        MiNvaVersion = Mid(MiVersion, 1, 2) & Format(Valor, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiNvaVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNvaVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        'No se puede poner en caso de error porque si no, no actualizan la version
        If Iniciando7 Then
            On Error Resume Next
        End If

        ' FEIDPC is added before the view is rebuilt so the new view includes it.
        Sql(Arregla_Sql("ALTER TABLE DPC ADD FEIDPC DATE"), "", False, True)


        ' A SELECT * view fixes its column list when it is created, so VI_CPC_DPC is dropped and
        ' recreated to pick up the new DPC column. DPC is joined on document, type and CDCDPC =
        ' NUMCPC.
        If SqlServer Then
            SS1 = "VI_CPC_DPC"
            Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & SS1 & "' AND TYPE = 'V') DROP VIEW " & SS1 & " ", "", False, True)
            Sql("CREATE VIEW " & SS1 & " AS SELECT * FROM CPC INNER JOIN DPC ON CPC.DOCCPC = DPC.DOCDPC AND CPC.TIPCPC = DPC.TIPDPC AND CPC.NUMCPC = DPC.CDCDPC ", "", False, True)
        End If

        MiVersion = MiNvaVersion
        Sql("UPDATE VERSION SET VER = '" & MiNvaVersion & "'", "", False, True)

        Abriendo.Text = "Nueva versión " & MiNvaVersion & " actualizada"

        Application.DoEvents()

    End Sub

    Sub Version_738_739()

        Dim MiNvaVersion As String
        Dim Valor As Integer
        Dim SS1 As String

        Valor = CInt(Val(Mid(MiVersion, 3, 3)) + 1)
        MiNvaVersion = Mid(MiVersion, 1, 2) & Format(Valor, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiNvaVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNvaVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        'No se puede poner en caso de error porque si no, no actualizan la version
        If Iniciando7 Then
            On Error Resume Next
        End If

        ' PROCO1, which Version_737_738 added to PA1, is dropped and replaced by PROPA1. Its
        ' values are not copied across, so PROPA1 starts empty.
        SS1 = Arregla_Sql("ALTER TABLE PA1 DROP COLUMN PROCO1")
        Sql(SS1, "", False, True)
        SS1 = Arregla_Sql("ALTER TABLE PA1 ADD PROPA1 INTEGER")
        Sql(SS1, "", False, True)

        MiVersion = MiNvaVersion
        Sql("UPDATE VERSION SET VER = '" & MiNvaVersion & "'", "", False, True)

        Abriendo.Text = "Nueva versión " & MiNvaVersion & " actualizada"

        Application.DoEvents()

    End Sub

    Sub Version_737_738()

        Dim MiNvaVersion As String
        Dim Valor As Integer

        Valor = CInt(Val(Mid(MiVersion, 3, 3)) + 1)
        MiNvaVersion = Mid(MiVersion, 1, 2) & Format(Valor, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiNvaVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNvaVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        'No se puede poner en caso de error porque si no, no actualizan la version
        If Iniciando7 Then
            On Error Resume Next
        End If

        ' CLICO1 goes on CO1, and PROCO1 goes on PA1 only until the next step removes it.
        Sql(Arregla_Sql("ALTER TABLE CO1 ADD CLICO1 INTEGER"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE PA1 ADD PROCO1 INTEGER"), "", False, True)

        MiVersion = MiNvaVersion
        Sql("UPDATE VERSION SET VER = '" & MiNvaVersion & "'", "", False, True)

        Abriendo.Text = "Nueva versión " & MiNvaVersion & " actualizada"

        Application.DoEvents()

    End Sub

    Sub Version_736_737()

        Dim MiNvaVersion As String
        Dim Valor As Integer
        Dim SS1 As String

        Valor = CInt(Val(Mid(MiVersion, 3, 3)) + 1)
        MiNvaVersion = Mid(MiVersion, 1, 2) & Format(Valor, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiNvaVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNvaVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        'No se puede poner en caso de error porque si no, no actualizan la version
        If Iniciando7 Then
            On Error Resume Next
        End If

        ' Two columns are added and FMUDES changes type. Each statement passes through
        ' Arregla_Sql, and none of them branch on SqlServer.
        Sql(Arregla_Sql("ALTER TABLE ART ADD MERART DECIMAL"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE PRO ADD LOTPRO VARCHAR(10)"), "", False, True)
        SS1 = "ALTER TABLE DES ALTER COLUMN FMUDES MEMO"
        Sql(Arregla_Sql(SS1), "", False, True)

        MiVersion = MiNvaVersion
        Sql("UPDATE VERSION SET VER = '" & MiNvaVersion & "'", "", False, True)

        Abriendo.Text = "Nueva versión " & MiNvaVersion & " actualizada"

        Application.DoEvents()

    End Sub

    Sub Version_735_736()

        Dim MiNvaVersion As String
        Dim Valor As Integer
        Dim SS1 As String

        Valor = CInt(Val(Mid(MiVersion, 3, 3)) + 1)
        MiNvaVersion = Mid(MiVersion, 1, 2) & Format(Valor, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiNvaVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNvaVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        'No se puede poner en caso de error porque si no, no actualizan la version
        If Iniciando7 Then
            On Error Resume Next
        End If

        ' Unlike the neighbouring steps, these statements are sent without Arregla_Sql. The copy
        ' fills XCODFANI from CODFANI for every existing FANI row.
        SS1 = "ALTER TABLE FANI ADD XCODFANI VARCHAR(20)"
        Sql(SS1, "", False, True)
        SS1 = "UPDATE FANI SET XCODFANI = CODFANI"
        Sql(SS1, "", False, True)

        MiVersion = MiNvaVersion
        Sql("UPDATE VERSION SET VER = '" & MiNvaVersion & "'", "", False, True)

        Abriendo.Text = "Nueva versión " & MiNvaVersion & " actualizada"

        Application.DoEvents()

    End Sub

    Sub Version_734_735()

        Dim MiNvaVersion As String
        Dim Valor As Integer
        Dim SS1 As String

        Valor = CInt(Val(Mid(MiVersion, 3, 3)) + 1)
        MiNvaVersion = Mid(MiVersion, 1, 2) & Format(Valor, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiNvaVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNvaVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        'No se puede poner en caso de error porque si no, no actualizan la version
        If Iniciando7 Then
            On Error Resume Next
        End If


        ' On SQL Server, constraint I_DES is dropped before the columns are added and rebuilt
        ' afterwards over four columns. The NOT NULL DEFAULT 0 columns give existing rows CLIDES =
        ' 0 and TIPDES = '0', so for old rows the new index is still unique exactly when the
        ' ARTDES and LINDES pairs were.
        If SqlServer Then
            Sql("ALTER TABLE DES DROP CONSTRAINT I_DES", "", False, True)
            SS1 = "ALTER TABLE DES ADD CLIDES INTEGER NOT NULL DEFAULT 0"
            Sql(SS1, "", False, True)
            SS1 = "ALTER TABLE DES ADD TIPDES CHAR(1) NOT NULL DEFAULT 0"
            Sql(SS1, "", False, True)
            SS1 = "CREATE UNIQUE INDEX [I_DES] ON [DES]([ARTDES],[CLIDES],[TIPDES],[LINDES])"
            Sql(SS1, "", False, True)
        Else
            ' Other engines get nullable columns with no default, and their index on DES is not
            ' changed.
            SS1 = "ALTER TABLE DES ADD CLIDES INTEGER"
            Sql(SS1, "", False, True)
            SS1 = "ALTER TABLE DES ADD TIPDES CHAR(1)"
            Sql(SS1, "", False, True)
        End If

        MiVersion = MiNvaVersion
        Sql("UPDATE VERSION SET VER = '" & MiNvaVersion & "'", "", False, True)

        Abriendo.Text = "Nueva versión " & MiNvaVersion & " actualizada"

        Application.DoEvents()

    End Sub

    Sub Version_733_734()

        Dim MiNvaVersion As String
        Dim Valor As Integer
        Dim SS1 As String

        Valor = CInt(Val(Mid(MiVersion, 3, 3)) + 1)
        MiNvaVersion = Mid(MiVersion, 1, 2) & Format(Valor, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiNvaVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNvaVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        'No se puede poner en caso de error porque si no, no actualizan la version
        If Iniciando7 Then
            On Error Resume Next
        End If

        ' CES follows the same pattern as DES in the next step, except that I_CES is removed with
        ' DROP INDEX instead of DROP CONSTRAINT. Existing rows get TIPCES = '0', so the new
        ' three-column unique index holds for them whenever the ARTCES and CLICES pairs were
        ' already unique.
        If SqlServer Then
            Sql("DROP INDEX [CES].[I_CES]", "", False, True)
            SS1 = "ALTER TABLE CES ADD TIPCES CHAR(1) NOT NULL DEFAULT 0"
            Sql(SS1, "", False, True)
            SS1 = "CREATE UNIQUE INDEX [I_CES] ON [CES]([ARTCES],[CLICES],[TIPCES])"
            Sql(SS1, "", False, True)
        Else
            ' Outside SQL Server, only the column is added, and the index on CES stays as it was.
            SS1 = "ALTER TABLE CES ADD TIPCES CHAR(1)"
            Sql(SS1, "", False, True)
        End If

        MiVersion = MiNvaVersion
        Sql("UPDATE VERSION SET VER = '" & MiNvaVersion & "'", "", False, True)

        Abriendo.Text = "Nueva versión " & MiNvaVersion & " actualizada"

        Application.DoEvents()

    End Sub

End Class
