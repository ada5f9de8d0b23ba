' Upgrades the database one schema version per method, and each method follows the same sequence.
' It marks the stored version with a leading X, applies its changes, and then writes the next
' version number and assigns it to MiVersion. Because each method both reads and advances
' MiVersion, running them one after another moves the version forward step by step. The 390→391
' step replaces the trigger sets on CLI and PRO. The 389→390 step adds two DHO columns. The
' 388→389 step edits CFGPRE configuration values. Progress is shown on the Abriendo label.
Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

    Public Sub Version_390_391()

        Dim Nueva_Version As String
        ' The number is taken from characters 3 to 5 of MiVersion, and the first two characters
        ' are kept as a prefix. For example, "AB390" gives Val("390")+1 = 391 and becomes "AB391".
        ' "AB099" becomes "AB100", because Format pads the number to three digits.
        Dim NumeroVersion As Integer = Val(Mid(MiVersion, 3, 3)) + 1

        Nueva_Version = Mid(MiVersion, 1, 2) + Format(NumeroVersion, "000")


        ' While the steps below run, the stored version carries a leading X. The plain new version
        ' is written only at the end of this method, so an interrupted run leaves the X-marked
        ' value behind.
        Sql("UPDATE VERSION SET VER = 'X" + MiVersion + "'", "", False, True)

        Depura("Actualizando versión " + MiVersion + " a " + Nueva_Version + "(" + Glo_Catalogo + ")", False)

        Abriendo.Text = "(" + Glo_Catalogo + ") Actualizando versión " + MiVersion + " a " + Nueva_Version + ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        ' DoEvents lets the label text and the wait cursor repaint before the long SQL work
        ' begins.
        Application.DoEvents()
        If Iniciando7 Then
            ' Errors are skipped only when Iniciando7 is set. Otherwise a failing statement leaves
            ' the sub without reaching the final version update, so the X-marked value stays
            ' stored.
            On Error Resume Next
        End If
        If SqlServer Then
            ' The three older TR_CLI_PCL_* triggers are removed, and their roles are taken over by
            ' the combined TR_CLI_DEL, TR_CLI_INS and TR_CLI_UPD created below.
            Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = 'TR_CLI_PCL_DEL' AND TYPE = 'TR') DROP TRIGGER TR_CLI_PCL_DEL ", "", False, True)
            Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = 'TR_CLI_PCL_UPD' AND TYPE = 'TR') DROP TRIGGER TR_CLI_PCL_UPD ", "", False, True)
            Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = 'TR_CLI_PCL_INS' AND TYPE = 'TR') DROP TRIGGER TR_CLI_PCL_INS ", "", False, True)

            Dim Disparador As String = "TR_CLI_DEL"
            ' Each trigger is dropped if it exists and then recreated, so the step can be run
            ' again without a "trigger already exists" error.
            Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" + Disparador + "' AND TYPE = 'TR') DROP TRIGGER " + Disparador + " ", "", False, True)
            ' On delete from CLI, every PCL row whose CLIPCL matches a deleted CODCLI is removed.
            Sql("CREATE TRIGGER " + Disparador + " ON CLI    FOR DELETE AS    SET NOCOUNT ON    DELETE P FROM PCL P INNER JOIN DELETED ON P.CLIPCL = DELETED.CODCLI    ", "", False, True)

            Disparador = "TR_CLI_INS"
            Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" + Disparador + "' AND TYPE = 'TR') DROP TRIGGER " + Disparador + " ", "", False, True)
            ' A cursor walks every inserted client, joining NOMCLI, RZSCLI and TELCLI with spaces,
            ' with NULLs turned into empty text. For client 7 with name "ANA", a NULL RZSCLI and
            ' phone "600", the text is "ANA  600". Each distinct CADENA that FN_PALABRAS returns
            ' for that text is stored in PCL with the client code. A DIE row with CODDIE = 1,
            ' copied from the client columns, is then inserted only if none exists for that
            ' client.
            Sql("CREATE TRIGGER " + Disparador + " ON CLI    FOR INSERT AS       DECLARE @CODIGO INT, @TEXTO VARCHAR(500), @PALABRA VARCHAR(500), @I SMALLINT, @PUESTAS VARCHAR(500)     DECLARE IR CURSOR FOR SELECT INSERTED.CODCLI, ISNULL(INSERTED.NOMCLI,'')+' '+ISNULL(INSERTED.RZSCLI,'')+' '+ISNULL(INSERTED.TELCLI,'') FROM INSERTED     OPEN IR       FETCH NEXT FROM IR INTO @CODIGO, @TEXTO       WHILE  @@FETCH_STATUS=0         BEGIN   " + vbTab + "    INSERT INTO PCL SELECT DISTINCT CADENA, @CODIGO FROM FN_PALABRAS(@TEXTO)          FETCH NEXT FROM IR INTO @CODIGO, @TEXTO        END    CLOSE IR    DEALLOCATE IR    INSERT INTO DIE (CLIDIE,CODDIE,POEDIE,PREDIE,DIEDIE,CPEDIE,TELDIE,TE1DIE,TEXDIE,DESDIE,PAIDIE,PERDIE,CGODIE,EMADIE,AGEDIE,AG2DIE,AG3DIE,AG4DIE,AG5DIE,AG6DIE,FPADIE,CPEXDIE,BCENDIE,ESTDIE)         SELECT DISTINCT CODCLI,1,POBCLI,PROCLI,DIRCLI,CPOCLI,TELCLI,TE1CLI,TEXCLI,NOMCLI,PAICLI,PERCLI,CGOCLI,EMACLI,AGECLI,AG2CLI,AG3CLI,AG4CLI,AG5CLI,AG6CLI,FPACLI,CPECLI,BCENCLI,'' FROM INSERTED        WHERE NOT EXISTS (SELECT DIE.CLIDIE FROM DIE WHERE INSERTED.CODCLI = DIE.CLIDIE AND 1 = DIE.CODDIE)  ", "", False, True)

            Disparador = "TR_CLI_UPD"
            Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" + Disparador + "' AND TYPE = 'TR') DROP TRIGGER " + Disparador + " ", "", False, True)
            ' PCL is rebuilt only when CODCLI, NOMCLI, RZSCLI or TELCLI is in the SET list. Within
            ' that, only rows where one of the three text columns actually differs are deleted and
            ' reindexed. The DIE insert and update follow the END, so they run on every update. A
            ' missing CODDIE 1 row is added, and an existing one is overwritten from the new
            ' client values.
            Sql("CREATE TRIGGER " + Disparador + " ON CLI    FOR UPDATE AS    SET NOCOUNT ON IF UPDATE(CODCLI) OR UPDATE(NOMCLI) OR UPDATE(RZSCLI) OR UPDATE(TELCLI) BEGIN     DECLARE @CODIGO INT, @TEXTO VARCHAR(500), @PALABRA VARCHAR(500), @I SMALLINT, @PUESTAS VARCHAR(500)     DELETE P FROM PCL P INNER JOIN DELETED ON P.CLIPCL = DELETED.CODCLI LEFT OUTER JOIN INSERTED ON DELETED.CODCLI = INSERTED.CODCLI WHERE ISNULL(INSERTED.NOMCLI,'') != ISNULL(DELETED.NOMCLI,'') OR ISNULL(INSERTED.RZSCLI,'') != ISNULL(DELETED.RZSCLI,'') OR ISNULL(INSERTED.TELCLI,'') != ISNULL(DELETED.TELCLI,'')     DECLARE IR CURSOR FOR SELECT INSERTED.CODCLI, ISNULL(INSERTED.NOMCLI,'')+' '+ISNULL(INSERTED.RZSCLI,'')+' '+ISNULL(INSERTED.TELCLI,'') FROM INSERTED LEFT OUTER JOIN DELETED ON INSERTED.CODCLI = DELETED.CODCLI WHERE ISNULL(INSERTED.NOMCLI,'') != ISNULL(DELETED.NOMCLI,'') OR ISNULL(INSERTED.RZSCLI,'') != ISNULL(DELETED.RZSCLI,'') OR ISNULL(INSERTED.TELCLI,'') != ISNULL(DELETED.TELCLI,'')     OPEN IR       FETCH NEXT FROM IR INTO @CODIGO, @TEXTO       WHILE  @@FETCH_STATUS=0         BEGIN   " + vbTab + "    INSERT INTO PCL SELECT DISTINCT CADENA, @CODIGO FROM FN_PALABRAS(@TEXTO)          FETCH NEXT FROM IR INTO @CODIGO, @TEXTO        END    CLOSE IR    DEALLOCATE IR END INSERT INTO DIE (CLIDIE,CODDIE,POEDIE,PREDIE,DIEDIE,CPEDIE,TELDIE,TE1DIE,TEXDIE,DESDIE,PAIDIE,PERDIE,CGODIE,EMADIE,AGEDIE,AG2DIE,AG3DIE,AG4DIE,AG5DIE,AG6DIE,FPADIE,CPEXDIE,BCENDIE,ESTDIE)     SELECT DISTINCT CODCLI,1,POBCLI,PROCLI,DIRCLI,CPOCLI,TELCLI,TE1CLI,TEXCLI,NOMCLI,PAICLI,PERCLI,CGOCLI,EMACLI,AGECLI,AG2CLI,AG3CLI,AG4CLI,AG5CLI,AG6CLI,FPACLI,CPECLI,BCENCLI,'' FROM INSERTED    WHERE NOT EXISTS (SELECT DIE.CLIDIE FROM DIE WHERE INSERTED.CODCLI = DIE.CLIDIE AND 1 = DIE.CODDIE) UPDATE DIE SET POEDIE=POBCLI,PREDIE=PROCLI,DIEDIE=DIRCLI,CPEDIE=CPOCLI,TELDIE=TELCLI,TE1DIE=TE1CLI,TEXDIE=TEXCLI,DESDIE=NOMCLI,PAIDIE=PAICLI,PERDIE=PERCLI,CGODIE=CGOCLI,EMADIE=EMACLI,AGEDIE=AGECLI,AG2DIE=AG2CLI,AG3DIE=AG3CLI,AG4DIE=AG4CLI,AG5DIE=AG5CLI,AG6DIE=AG6CLI,FPADIE=FPACLI,CPEXDIE=CPECLI,BCENDIE=BCENCLI    FROM DIE INNER JOIN INSERTED ON INSERTED.CODCLI = DIE.CLIDIE AND 1 = DIE.CODDIE  ", "", False, True)

            ' The older TR_PRO_PPL_* triggers are dropped whatever the Crear checks below decide.
            ' When Crear is False, PRO is therefore left without either set.
            Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = 'TR_PRO_PPL_DEL' AND TYPE = 'TR') DROP TRIGGER TR_PRO_PPL_DEL ", "", False, True)
            Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = 'TR_PRO_PPL_UPD' AND TYPE = 'TR') DROP TRIGGER TR_PRO_PPL_UPD ", "", False, True)
            Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = 'TR_PRO_PPL_INS' AND TYPE = 'TR') DROP TRIGGER TR_PRO_PPL_INS ", "", False, True)

            ' Crear turns False only when Haz_Susti_Tablas is set and Se_Sustituye_Tabla("PRO")
            ' returns True. The same check is repeated before each of the three PRO triggers.
            Dim Crear As Boolean = True
            If Haz_Susti_Tablas Then
                If Se_Sustituye_Tabla("PRO") Then
                    Crear = False
                End If
            End If
            If Crear Then
                Disparador = "TR_PRO_DEL"
                Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" + Disparador + "' AND TYPE = 'TR') DROP TRIGGER " + Disparador + " ", "", False, True)
                ' On delete from PRO, the matching PPL rows, keyed by PROPPL, are removed.
                Sql("CREATE TRIGGER " + Disparador + " ON PRO    FOR DELETE AS  SET NOCOUNT ON    DELETE P FROM PPL P INNER JOIN DELETED ON P.PROPPL = DELETED.CODPRO   ", "", False, True)
            End If

            Crear = True
            If Haz_Susti_Tablas Then
                If Se_Sustituye_Tabla("PRO") Then
                    Crear = False
                End If
            End If
            If Crear Then
                Disparador = "TR_PRO_INS"
                Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" + Disparador + "' AND TYPE = 'TR') DROP TRIGGER " + Disparador + " ", "", False, True)
                ' This mirrors TR_CLI_INS for PRO. Words from NOMPRO, RZSPRO and TELPRO go into
                ' PPL, and a DIP row with CODDIP = 1 is added when absent. The DIP column list
                ' differs from DIE: it has CENTDIP and no agent, payment or bank fields.
                Sql("CREATE TRIGGER " + Disparador + " ON PRO    FOR INSERT AS     DECLARE @CODIGO INT, @TEXTO VARCHAR(500), @PALABRA VARCHAR(500), @I SMALLINT, @PUESTAS VARCHAR(500)     DECLARE IR CURSOR FOR SELECT INSERTED.CODPRO, ISNULL(INSERTED.NOMPRO,'')+' '+ISNULL(INSERTED.RZSPRO,'')+' '+ISNULL(INSERTED.TELPRO,'') FROM INSERTED      OPEN IR       FETCH NEXT FROM IR INTO @CODIGO, @TEXTO       WHILE  @@FETCH_STATUS=0         BEGIN      " + vbTab + " INSERT INTO PPL SELECT DISTINCT CADENA, @CODIGO FROM FN_PALABRAS(@TEXTO)          FETCH NEXT FROM IR INTO @CODIGO, @TEXTO        END    CLOSE IR    DEALLOCATE IR    INSERT INTO DIP (PRODIP,CODDIP,POEDIP,PREDIP,DIEDIP,CPEDIP,TELDIP,TE1DIP,TEXDIP,DESDIP,PAIDIP,PERDIP,CGODIP,EMADIP,CPEXDIP,CENTDIP)         SELECT DISTINCT CODPRO,1,POBPRO,PROPRO,DIRPRO,CPOPRO,TELPRO,TE1PRO,TEXPRO,NOMPRO,PAIPRO,PERPRO,CGOPRO,EMAPRO,CPEPRO,CENTPRO FROM INSERTED        WHERE NOT EXISTS (SELECT DIP.PRODIP FROM DIP WHERE INSERTED.CODPRO = DIP.PRODIP AND 1 = DIP.CODDIP)  ", "", False, True)
            End If

            Crear = True
            If Haz_Susti_Tablas Then
                If Se_Sustituye_Tabla("PRO") Then
                    Crear = False
                End If
            End If
            If Crear Then
                Disparador = "TR_PRO_UPD"
                Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" + Disparador + "' AND TYPE = 'TR') DROP TRIGGER " + Disparador + " ", "", False, True)
                ' This mirrors TR_CLI_UPD for PRO. Reindexing happens only when the name, RZS or
                ' phone text changed, while the DIP code-1 insert and update run on every update.
                Sql("CREATE TRIGGER " + Disparador + " ON PRO    FOR UPDATE AS  IF UPDATE(CODPRO) OR UPDATE(NOMPRO) OR UPDATE(RZSPRO) OR UPDATE(TELPRO) BEGIN     DECLARE @CODIGO INT, @TEXTO VARCHAR(500), @PALABRA VARCHAR(500), @I SMALLINT, @PUESTAS VARCHAR(500)     DELETE P FROM PPL P INNER JOIN DELETED ON P.PROPPL = DELETED.CODPRO LEFT OUTER JOIN INSERTED ON DELETED.CODPRO = INSERTED.CODPRO WHERE ISNULL(INSERTED.NOMPRO,'') != ISNULL(DELETED.NOMPRO,'') OR ISNULL(INSERTED.RZSPRO,'') != ISNULL(DELETED.RZSPRO,'') OR ISNULL(INSERTED.TELPRO,'') != ISNULL(DELETED.TELPRO,'')     DECLARE IR CURSOR FOR SELECT INSERTED.CODPRO, ISNULL(INSERTED.NOMPRO,'')+' '+ISNULL(INSERTED.RZSPRO,'')+' '+ISNULL(INSERTED.TELPRO,'') FROM INSERTED LEFT OUTER JOIN DELETED ON INSERTED.CODPRO = DELETED.CODPRO WHERE ISNULL(INSERTED.NOMPRO,'') != ISNULL(DELETED.NOMPRO,'') OR ISNULL(INSERTED.RZSPRO,'') != ISNULL(DELETED.RZSPRO,'') OR ISNULL(INSERTED.TELPRO,'') != ISNULL(DELETED.TELPRO,'')     OPEN IR       FETCH NEXT FROM IR INTO @CODIGO, @TEXTO       WHILE  @@FETCH_STATUS=0         BEGIN      " + vbTab + " INSERT INTO PPL SELECT DISTINCT CADENA, @CODIGO FROM FN_PALABRAS(@TEXTO)          FETCH NEXT FROM IR INTO @CODIGO, @TEXTO        END    CLOSE IR    DEALLOCATE IR END INSERT INTO DIP (PRODIP,CODDIP,POEDIP,PREDIP,DIEDIP,CPEDIP,TELDIP,TE1DIP,TEXDIP,DESDIP,PAIDIP,PERDIP,CGODIP,EMADIP,CPEXDIP,CENTDIP)     SELECT DISTINCT CODPRO,1,POBPRO,PROPRO,DIRPRO,CPOPRO,TELPRO,TE1PRO,TEXPRO,NOMPRO,PAIPRO,PERPRO,CGOPRO,EMAPRO,CPEPRO,CENTPRO FROM INSERTED    WHERE NOT EXISTS (SELECT DIP.PRODIP FROM DIP WHERE INSERTED.CODPRO = DIP.PRODIP AND 1 = DIP.CODDIP) UPDATE DIP SET POEDIP=POBPRO,PREDIP=PROPRO,DIEDIP=DIRPRO,CPEDIP=CPOPRO,TELDIP=TELPRO,TE1DIP=TE1PRO,TEXDIP=TEXPRO,DESDIP=NOMPRO,PAIDIP=PAIPRO,PERDIP=PERPRO,CGODIP=CGOPRO,EMADIP=EMAPRO,CPEXDIP=CPEPRO,CENTDIP=CENTPRO    FROM DIP INNER JOIN INSERTED ON INSERTED.CODPRO = DIP.PRODIP AND 1 = DIP.CODDIP  ", "", False, True)
            End If
        End If

        ' MiVersion is advanced before the stored value, so a later step in the same run computes
        ' its number from the new version.
        MiVersion = Nueva_Version
        Sql("UPDATE VERSION SET VER = '" + Nueva_Version + "'", "", False, True)
        Abriendo.Text = "Nueva versión " + Nueva_Version + " actualizada"
        Application.DoEvents()
    End Sub

    Public Sub Version_389_390()

        Dim Nueva_Version As String
        Dim NumeroVersion As Integer = Val(Mid(MiVersion, 3, 3)) + 1

        Nueva_Version = Mid(MiVersion, 1, 2) + Format(NumeroVersion, "000")


        Sql("UPDATE VERSION SET VER = 'X" + MiVersion + "'", "", False, True)

        Depura("Actualizando versión " + MiVersion + " a " + Nueva_Version + "(" + Glo_Catalogo + ")", False)

        Abriendo.Text = "(" + Glo_Catalogo + ") Actualizando versión " + MiVersion + " a " + Nueva_Version + ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If
        If SqlServer Then
            Dim C_Sql As String
            ' On SQL Server, NOT NULL DEFAULT '' fills the new column with '' in rows that already
            ' exist. Both statements go through Arregla_Sql before Sql.
            C_Sql = "ALTER TABLE DHO ADD ARTDHO VARCHAR(15) NOT NULL DEFAULT ''"
            Sql(Arregla_Sql(C_Sql), "", False, True)
            C_Sql = "ALTER TABLE DHO ADD MATDHO VARCHAR(15) NOT NULL DEFAULT ''"
            Sql(Arregla_Sql(C_Sql), "", False, True)
        Else
            Dim C_Sql As String
            ' On other databases, the columns are added as CHAR(15) with no default or NOT NULL
            ' clause.
            C_Sql = "ALTER TABLE DHO ADD ARTDHO CHAR(15)"
            Sql(Arregla_Sql(C_Sql), "", False, True)
            C_Sql = "ALTER TABLE DHO ADD MATDHO CHAR(15)"
            Sql(Arregla_Sql(C_Sql), "", False, True)
        End If

        MiVersion = Nueva_Version
        Sql("UPDATE VERSION SET VER = '" + Nueva_Version + "'", "", False, True)
        Abriendo.Text = "Nueva versión " + Nueva_Version + " actualizada"
        Application.DoEvents()
    End Sub

    Public Sub Version_388_389()

        Dim Nueva_Version As String
        Dim NumeroVersion As Integer = Val(Mid(MiVersion, 3, 3)) + 1

        Nueva_Version = Mid(MiVersion, 1, 2) + Format(NumeroVersion, "000")


        Sql("UPDATE VERSION SET VER = 'X" + MiVersion + "'", "", False, True)

        Depura("Actualizando versión " + MiVersion + " a " + Nueva_Version + "(" + Glo_Catalogo + ")", False)

        Abriendo.Text = "(" + Glo_Catalogo + ") Actualizando versión " + MiVersion + " a " + Nueva_Version + ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If

        Dim T As System.Data.DataSet
        ' Only the CFGPRE rows keyed 'INICIO-PANT-COSTES' are read. If there are none, the loop
        ' does nothing and only the version changes.
        T = Sel("SELECT * FROM CFGPRE WHERE CLACFGPRE = 'INICIO-PANT-COSTES'", "", "", False, False, "", "", False)
        For Each MR_CFGPRE As DataRow In T.Tables(0).Rows
            ' QuitarNulos is called on the row before VALCFGPRE is read and compared.
            QuitarNulos(MR_CFGPRE, True, False, "")
            ' Rows that already contain U-PRO-DAP are skipped, so rerunning the step does not add
            ' it twice.
            If InStr(MR_CFGPRE.Item("VALCFGPRE"), "U-PRO-DAP") = 0 Then
                ' U-PRO-DAP is inserted right after U-MOD-PRE. For example, "A,U-MOD-PRE,B"
                ' becomes "A,U-MOD-PRE,U-PRO-DAP,B". If U-MOD-PRE is absent, Replace leaves the
                ' value unchanged, but Graba is still called.
                MR_CFGPRE.Item("VALCFGPRE") = Replace(MR_CFGPRE.Item("VALCFGPRE"), "U-MOD-PRE", "U-MOD-PRE,U-PRO-DAP")
                Graba("CFGPRE", MR_CFGPRE, "S", "", False, "", "", "", "", "")
            End If
        Next

        MiVersion = Nueva_Version
        Sql("UPDATE VERSION SET VER = '" + Nueva_Version + "'", "", False, True)
        Abriendo.Text = "Nueva versión " + Nueva_Version + " actualizada"
        Application.DoEvents()
    End Sub

End Class
