' Schema upgrade steps that each move the database one version forward, from 1069 to 1079. Every
' step follows the same sequence: it derives the next version from the shared MiVersion, stores
' the old version prefixed with 'X' while it works, logs the step and shows it in Abriendo, runs
' its DDL, and then writes the new version back to both MiVersion and the VERSION table. Because
' each step reads the MiVersion left by the previous one, running them out of order would label
' the database with the wrong version. Several steps only bump the number, and some branch on
' SqlServer to use dialect-specific statements.
Imports Prinerex.Datos
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports Prinerex.Funciones
Imports System.Management
Imports System.Runtime.Remoting.Messaging
Imports System.ServiceProcess
Imports Microsoft.Reporting.WinForms
Imports System.Security.Cryptography
Imports Microsoft.PointOfService

Partial Public Class FR_INICIO

    Inherits System.Windows.Forms.Form

#Region " COSAS DE WINDOWS "
#End Region

#Region " Versiones "


    ''' <summary>
    ''' Adds six paired document/type/number columns to HOPE. It uses the same version bookkeeping
    ''' as every other step in this region.
    ''' </summary>
    Public Sub Version_1078_1079()
        Dim laversion As String, versitem As Integer

        ' Characters 3 to 6 of MiVersion are the running number. For "011078", Mid gives "1078",
        ' versitem becomes 1079 and laversion becomes "011079". If Val finds no digits it returns
        ' 0, which gives "0001". Format "0000" pads to four digits but does not truncate, so 9999
        ' would become five digits.
        versitem = Val(Mid(MiVersion, 3, 4)) + 1
        laversion = Mid(MiVersion, 1, 2) & Format(versitem, "0000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & laversion & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & laversion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()


        ' The error handler is installed only when Iniciando7 is set. In that case a failing
        ' ALTER, such as one on a column that already exists, is skipped and the version is still
        ' advanced. Without it, the first error leaves the 'X' marker in place.
        If Iniciando7 Then On Error Resume Next

        Dim elsql As String

        ' On SQL Server the new columns are NOT NULL with defaults, so existing rows receive '' or
        ' 0. The other branch adds nullable columns without defaults, so existing rows hold NULL
        ' there.
        If SqlServer Then
            elsql = "ALTER TABLE HOPE ADD DOCEHOPE CHAR(3) NOT NULL DEFAULT ''"
            ' Each statement passes through Arregla_Sql before it runs, the same way the other
            ' ALTER statements in this region are handled.
            elsql = Arregla_Sql(elsql)
            Sql(elsql, "", False, True)

            elsql = "ALTER TABLE HOPE ADD TIPEHOPE CHAR(1) NOT NULL DEFAULT ''"
            elsql = Arregla_Sql(elsql)
            Sql(elsql, "", False, True)

            elsql = "ALTER TABLE HOPE ADD NUMEHOPE INT NOT NULL DEFAULT 0"
            elsql = Arregla_Sql(elsql)
            Sql(elsql, "", False, True)

            elsql = "ALTER TABLE HOPE ADD DOCRHOPE CHAR(3) NOT NULL DEFAULT ''"
            elsql = Arregla_Sql(elsql)
            Sql(elsql, "", False, True)

            elsql = "ALTER TABLE HOPE ADD TIPRHOPE CHAR(1) NOT NULL DEFAULT ''"
            elsql = Arregla_Sql(elsql)
            Sql(elsql, "", False, True)

            elsql = "ALTER TABLE HOPE ADD NUMRHOPE INT NOT NULL DEFAULT 0"
            elsql = Arregla_Sql(elsql)
            Sql(elsql, "", False, True)
        Else
            elsql = "ALTER TABLE HOPE ADD DOCEHOPE CHAR(3)"
            elsql = Arregla_Sql(elsql)
            Sql(elsql, "", False, True)

            elsql = "ALTER TABLE HOPE ADD TIPEHOPE CHAR(1)"
            elsql = Arregla_Sql(elsql)
            Sql(elsql, "", False, True)

            elsql = "ALTER TABLE HOPE ADD NUMEHOPE INT"
            elsql = Arregla_Sql(elsql)
            Sql(elsql, "", False, True)

            elsql = "ALTER TABLE HOPE ADD DOCRHOPE CHAR(3)"
            elsql = Arregla_Sql(elsql)
            Sql(elsql, "", False, True)

            elsql = "ALTER TABLE HOPE ADD TIPRHOPE CHAR(1)"
            elsql = Arregla_Sql(elsql)
            Sql(elsql, "", False, True)

            elsql = "ALTER TABLE HOPE ADD NUMRHOPE INT"
            elsql = Arregla_Sql(elsql)
            Sql(elsql, "", False, True)

        End If

        ' MiVersion is updated before the next step runs, because that step computes its own
        ' target from this value.
        MiVersion = laversion
        Sql("UPDATE VERSION SET VER = '" & laversion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & laversion & " actualizada"
        Application.DoEvents()


    End Sub

    ''' <summary>
    ''' This step changes no schema and only advances the version number.
    ''' </summary>
    Public Sub Version_1077_1078()
        Dim laversion As String, versitem As Integer

        versitem = Val(Mid(MiVersion, 3, 4)) + 1
        laversion = Mid(MiVersion, 1, 2) & Format(versitem, "0000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & laversion & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & laversion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()


        If Iniciando7 Then On Error Resume Next


        MiVersion = laversion
        Sql("UPDATE VERSION SET VER = '" & laversion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & laversion & " actualizada"
        Application.DoEvents()


    End Sub

    ''' <summary>
    ''' Replaces the default on PRO.A_COFPRO and removes DAP.PESREADAP.
    ''' </summary>
    Public Sub Version_1076_1077()
        Dim laversion As String, versitem As Integer

        versitem = Val(Mid(MiVersion, 3, 4)) + 1
        laversion = Mid(MiVersion, 1, 2) & Format(versitem, "0000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & laversion & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & laversion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()


        If Iniciando7 Then On Error Resume Next

        Dim elsql As String

        If SqlServer Then

            ' On SQL Server a column can have only one default constraint, so the existing
            ' default, which has a system-generated name, is looked up by parent table and a name
            ' fragment before anything is dropped.
            elsql = "SELECT OBJECT_NAME(OBJECT_ID) AS NameofConstraint FROM sys.objects WHERE OBJECT_NAME(parent_object_id) = 'PRO' AND type_desc = 'DEFAULT_CONSTRAINT' AND OBJECT_NAME(OBJECT_ID) LIKE '%A_COFPRO%'"
            Dim nc As DataSet = Sel(elsql, "", "", False, False, "", "", False)
            ' If no matching constraint is found, nothing is dropped and no new default is created
            ' either.
            If nc.Tables.Count > 0 Then
                If nc.Tables(0).Rows.Count > 0 Then
                    ' Only the first matching row is used. Its name is concatenated directly into
                    ' the DROP statement.
                    elsql = "ALTER TABLE PRO DROP " & nc.Tables(0).Rows(0).Item(0)
                    Sql(elsql, "", False, True)

                    ' The replacement gets a fixed name, DEFAULT_A_COFPRO, and makes 'F' the
                    ' default for newly inserted rows. Existing values are left unchanged.
                    elsql = "ALTER TABLE PRO ADD CONSTRAINT DEFAULT_A_COFPRO DEFAULT 'F' FOR A_COFPRO"
                    Sql(elsql, "", False, True)
                End If
            End If


        End If

        ' This drops the PESREADAP column that Version_1073_1074 added, and it runs on every
        ' database kind. When Iniciando7 is set and the column is missing, the error is ignored.
        Sql("ALTER TABLE DAP DROP COLUMN PESREADAP", "", False, True)


        MiVersion = laversion
        Sql("UPDATE VERSION SET VER = '" & laversion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & laversion & " actualizada"
        Application.DoEvents()


    End Sub

    ''' <summary>
    ''' Adds two nullable INT columns to CLA. Existing rows get NULL in both.
    ''' </summary>
    Public Sub Version_1075_1076()
        Dim laversion As String, versitem As Integer

        versitem = Val(Mid(MiVersion, 3, 4)) + 1
        laversion = Mid(MiVersion, 1, 2) & Format(versitem, "0000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & laversion & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & laversion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()


        If Iniciando7 Then On Error Resume Next

        Dim elsql As String


        elsql = "ALTER TABLE CLA ADD TTACLICLA INT"
        elsql = Arregla_Sql(elsql)
        Sql(elsql, "", False, True)

        elsql = "ALTER TABLE CLA ADD ORDCLICLA INT"
        elsql = Arregla_Sql(elsql)
        Sql(elsql, "", False, True)


        MiVersion = laversion
        Sql("UPDATE VERSION SET VER = '" & laversion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & laversion & " actualizada"
        Application.DoEvents()


    End Sub

    ''' <summary>
    ''' This step changes no schema and only advances the version number.
    ''' </summary>
    Public Sub Version_1074_1075()
        Dim laversion As String, versitem As Integer

        versitem = Val(Mid(MiVersion, 3, 4)) + 1
        laversion = Mid(MiVersion, 1, 2) & Format(versitem, "0000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & laversion & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & laversion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()


        If Iniciando7 Then On Error Resume Next


        MiVersion = laversion
        Sql("UPDATE VERSION SET VER = '" & laversion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & laversion & " actualizada"
        Application.DoEvents()


    End Sub


    ''' <summary>
    ''' Adds PESREADAP to DAP, which Version_1076_1077 later drops.
    ''' </summary>
    Public Sub Version_1073_1074()
        Dim laversion As String, versitem As Integer

        versitem = Val(Mid(MiVersion, 3, 4)) + 1
        laversion = Mid(MiVersion, 1, 2) & Format(versitem, "0000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & laversion & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & laversion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()


        If Iniciando7 Then On Error Resume Next

        ' Unlike the neighbouring steps, this statement is sent without going through Arregla_Sql.
        Sql("ALTER TABLE DAP ADD PESREADAP DECIMAL(19,6)", "", False, True)


        MiVersion = laversion
        Sql("UPDATE VERSION SET VER = '" & laversion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & laversion & " actualizada"
        Application.DoEvents()


    End Sub

    ''' <summary>
    ''' Adds a nullable VARCHAR(10) column to DPCPREP.
    ''' </summary>
    Public Sub Version_1072_1073()
        Dim laversion As String, versitem As Integer

        versitem = Val(Mid(MiVersion, 3, 4)) + 1
        laversion = Mid(MiVersion, 1, 2) & Format(versitem, "0000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & laversion & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & laversion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()


        If Iniciando7 Then On Error Resume Next

        Dim elsql As String

        elsql = "ALTER TABLE DPCPREP ADD OBSDPCPREP VARCHAR(10)"
        elsql = Arregla_Sql(elsql)
        Sql(elsql, "", False, True)

        MiVersion = laversion
        Sql("UPDATE VERSION SET VER = '" & laversion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & laversion & " actualizada"
        Application.DoEvents()


    End Sub

    ''' <summary>
    ''' Adds a NOT NULL column with a default of 0 to DPCPREP. This step uses one statement for all
    ''' database kinds, while Version_1078_1079 splits its statements by dialect.
    ''' </summary>
    Public Sub Version_1071_1072()
        Dim laversion As String, versitem As Integer

        versitem = Val(Mid(MiVersion, 3, 4)) + 1
        laversion = Mid(MiVersion, 1, 2) & Format(versitem, "0000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & laversion & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & laversion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()


        If Iniciando7 Then On Error Resume Next

        Dim elsql As String

        elsql = "ALTER TABLE DPCPREP ADD LLLDPCPREP INTEGER NOT NULL DEFAULT 0"
        elsql = Arregla_Sql(elsql)
        Sql(elsql, "", False, True)

        MiVersion = laversion
        Sql("UPDATE VERSION SET VER = '" & laversion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & laversion & " actualizada"
        Application.DoEvents()


    End Sub

    ''' <summary>
    ''' Adds a nullable CHAR(1) column to CLI.
    ''' </summary>
    Public Sub Version_1070_1071()
        Dim laversion As String, versitem As Integer

        versitem = Val(Mid(MiVersion, 3, 4)) + 1
        laversion = Mid(MiVersion, 1, 2) & Format(versitem, "0000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & laversion & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & laversion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()


        If Iniciando7 Then On Error Resume Next

        Dim elsql As String

        elsql = "ALTER TABLE CLI ADD FAVCLNCLI CHAR(1)"
        elsql = Arregla_Sql(elsql)
        Sql(elsql, "", False, True)

        MiVersion = laversion
        Sql("UPDATE VERSION SET VER = '" & laversion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & laversion & " actualizada"
        Application.DoEvents()


    End Sub

    ''' <summary>
    ''' Rebuilds the SQL Server update trigger on CLI, then aligns the agent and payment fields of
    ''' each client's address 1 in DIE with the client's values.
    ''' </summary>
    Public Sub Version_1069_1070()
        Dim laversion As String, tabla As String, texto As String, versitem As Integer, trigg As Boolean

        versitem = Val(Mid(MiVersion, 3, 4)) + 1
        laversion = Mid(MiVersion, 1, 2) & Format(versitem, "0000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & laversion & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & laversion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()


        If Iniciando7 Then On Error Resume Next

        ' The trigger is rebuilt only on SQL Server. It is skipped when table substitution is
        ' active and CLI is among the substituted tables.
        If SqlServer Then
            trigg = True
            If Haz_Susti_Tablas Then
                If Se_Sustituye_Tabla("CLI") Then
                    trigg = False
                End If
            End If
            If trigg Then

                tabla = "TR_CLI_UPD"

                ' texto is a cursor declaration spliced into the trigger body. By default it pairs
                ' each updated client code with its name, business name and phone, joined by
                ' spaces, and ISNULL keeps a single NULL field from blanking the whole string.
                texto = "   DECLARE IR CURSOR FOR SELECT INSERTED.CODCLI, ISNULL(INSERTED.NOMCLI,'')+' '+ISNULL(INSERTED.RZSCLI,'')+' '+ISNULL(INSERTED.TELCLI,'') FROM INSERTED "
                ' The company checks run in order, so when both match, BELROTIX's text replaces
                ' VELMEREL's.
                If Empresa("VELMEREL") Then texto = "   DECLARE IR CURSOR FOR SELECT INSERTED.CODCLI, ISNULL(INSERTED.NOMCLI,'')+' '+ISNULL(INSERTED.RZSCLI,'')+' '+ISNULL(INSERTED.TELCLI,'')+' '+ISNULL(INSERTED.CIFCLI,'') FROM INSERTED "
                ' This variant reads the entire CLI table, plus every DIE row except address 1,
                ' instead of only INSERTED. As a result, each update of a client re-indexes the
                ' words of all clients and their extra addresses.
                If Empresa("BELROTIX") Then texto = "   DECLARE IR CURSOR FOR SELECT CODCLI AS CODCLI, ISNULL(NOMCLI,'')+' '+ISNULL(RZSCLI,'')+' '+ISNULL(TELCLI,'')+' '+ISNULL(CIFCLI,'') AS TEXTO FROM CLI UNION ALL SELECT CLIDIE AS CODCLI, ISNULL(DESDIE,'') AS TEXTO FROM DIE WHERE CODDIE <> 1 "

                ' An existing trigger with this name is dropped first, so that CREATE TRIGGER does
                ' not fail when the step is run again. WITH ENCRYPTION on the new trigger hides
                ' its definition in the catalog.
                Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & tabla & "' AND TYPE = 'TR') DROP TRIGGER " & tabla & " ", "", False, True)


                ' When the code, name, business name or phone changes, the trigger deletes the PCL
                ' word rows of the old codes. It then feeds each cursor text through FN_PALABRAS
                ' and inserts each distinct word not already stored for that code. Next, it
                ' creates a DIE address 1 copied from the client if none exists, with ESTDIE set
                ' to ''. Finally, if any address-related column was in the update and at least one
                ' row really differs from DELETED, it copies those columns into address 1 for all
                ' updated clients.
                Sql("CREATE TRIGGER " & tabla & " ON CLI WITH ENCRYPTION FOR UPDATE AS " &
                   "   SET NOCOUNT ON " &
                   "IF UPDATE(CODCLI) OR UPDATE(NOMCLI) OR UPDATE(RZSCLI) OR UPDATE(TELCLI) " &
                   "BEGIN  " &
                   "   DECLARE @CODIGO INT, @TEXTO VARCHAR(500), @PALABRA VARCHAR(500), @I SMALLINT, @PUESTAS VARCHAR(500)  " &
                   "   DELETE P FROM PCL P INNER JOIN DELETED ON P.CLIPCL = DELETED.CODCLI " & texto & "   OPEN IR       FETCH NEXT FROM IR INTO @CODIGO, @TEXTO       WHILE  @@FETCH_STATUS=0         BEGIN   " &
                   vbTab & "    INSERT INTO PCL SELECT DISTINCT CADENA, @CODIGO FROM FN_PALABRAS(@TEXTO) LEFT OUTER JOIN PCL ON CADENA = PCLPCL AND @CODIGO = CLIPCL WHERE PCLPCL IS NULL          FETCH NEXT FROM IR INTO @CODIGO, @TEXTO        END    CLOSE IR    DEALLOCATE IR " &
                   "END " &
                   "INSERT INTO DIE (CLIDIE,CODDIE,POEDIE,PREDIE,DIEDIE,CPEDIE,TELDIE,TE1DIE,TEXDIE,DESDIE,PAIDIE,PERDIE,CGODIE,EMADIE,AGEDIE,AG2DIE,AG3DIE,AG4DIE,AG5DIE,AG6DIE,FPADIE,ENVDIE,CPEXDIE,BCENDIE,EA1DIE,EA2DIE,EA3DIE,EA4DIE,DPTODIE,CENTDIE,ESTDIE,KMDDIE)     " &
                   "SELECT DISTINCT CODCLI,1,POBCLI,PROCLI,DIRCLI,CPOCLI,TELCLI,TE1CLI,TEXCLI,NOMCLI,PAICLI,PERCLI,CGOCLI,EMACLI,AGECLI,AG2CLI,AG3CLI,AG4CLI,AG5CLI,AG6CLI,FPACLI,ENVCLI,CPECLI,BCENCLI,EA1CLI,EA2CLI,EA3CLI,EA4CLI,DPTOCLI,CENTCLI,'',KMDCLI FROM INSERTED    WHERE NOT EXISTS (SELECT DIE.CLIDIE FROM DIE WHERE INSERTED.CODCLI = DIE.CLIDIE AND 1 = DIE.CODDIE) " &
                   "IF UPDATE(POBCLI) OR UPDATE(PROCLI) OR UPDATE(DIRCLI) OR UPDATE(CPOCLI) OR UPDATE(TELCLI) OR UPDATE(TE1CLI) OR UPDATE(TEXCLI) OR UPDATE(NOMCLI) OR UPDATE(PAICLI) OR UPDATE(PERCLI) OR UPDATE(CGOCLI) OR UPDATE(EMACLI) OR UPDATE(AGECLI) OR UPDATE(AG2CLI) OR UPDATE(AG3CLI) OR UPDATE(AG4CLI) OR UPDATE(AG5CLI) OR UPDATE(AG6CLI) OR UPDATE(FPACLI) OR UPDATE(ENVCLI) OR UPDATE(CPECLI) OR UPDATE(BCENCLI) OR UPDATE(EA1CLI) OR UPDATE(EA2CLI) OR UPDATE(EA3CLI) OR UPDATE(EA4CLI) OR UPDATE(DPTOCLI) OR UPDATE(CENTCLI) OR UPDATE(KMDCLI)   " &
                   " IF (SELECT COUNT(*) FROM INSERTED I INNER JOIN DELETED D ON I.CODCLI = D.CODCLI WHERE ( I.POBCLI <> D.POBCLI OR I.PROCLI <> D.PROCLI OR I.DIRCLI <> D.DIRCLI OR I.CPOCLI <> D.CPOCLI OR I.TELCLI <> D.TELCLI OR I.TE1CLI <> D.TE1CLI OR I.TEXCLI <> D.TEXCLI OR I.NOMCLI <> D.NOMCLI OR I.PAICLI <> D.PAICLI OR I.PERCLI <> D.PERCLI OR I.CGOCLI <> D.CGOCLI OR I.EMACLI <> D.EMACLI OR I.AGECLI <> D.AGECLI OR I.AG2CLI <> D.AG2CLI OR I.AG3CLI <> D.AG3CLI OR I.AG4CLI <> D.AG4CLI OR I.AG5CLI <> D.AG5CLI OR I.AG6CLI <> D.AG6CLI OR I.FPACLI <> D.FPACLI OR I.ENVCLI <> D.ENVCLI OR I.CPECLI <> D.CPECLI OR I.BCENCLI <> D.BCENCLI OR I.EA1CLI <> D.EA1CLI OR I.EA2CLI <> D.EA2CLI OR I.EA3CLI <> D.EA3CLI OR I.EA4CLI <> D.EA4CLI OR I.DPTOCLI <> D.DPTOCLI OR I.CENTCLI <> D.CENTCLI OR I.KMDCLI <> D.KMDCLI " &
                   ")) > 0       UPDATE DIE SET POEDIE=POBCLI,PREDIE=PROCLI,DIEDIE=DIRCLI,CPEDIE=CPOCLI,TELDIE=TELCLI,TE1DIE=TE1CLI,TEXDIE=TEXCLI,DESDIE=NOMCLI,PAIDIE=PAICLI,PERDIE=PERCLI,CGODIE=CGOCLI,EMADIE=EMACLI,AGEDIE=AGECLI,AG2DIE=AG2CLI,AG3DIE=AG3CLI,AG4DIE=AG4CLI,AG5DIE=AG5CLI,AG6DIE=AG6CLI,FPADIE=FPACLI,ENVDIE=ENVCLI,CPEXDIE=CPECLI,BCENDIE=BCENCLI,EA1DIE=EA1CLI,EA2DIE=EA2CLI,EA3DIE=EA3CLI,EA4DIE=EA4CLI,DPTODIE=DPTOCLI,CENTDIE=CENTCLI,KMDDIE=KMDCLI   " &
                    "    FROM DIE INNER JOIN INSERTED ON INSERTED.CODCLI = DIE.CLIDIE AND 1 = DIE.CODDIE  ", "", False, True)

            End If

            ' This is a one-off sync for existing data. Address 1 gets the client's current agent
            ' and payment method wherever they differ, and this runs on SQL Server even when the
            ' trigger rebuild was skipped.
            Sql("UPDATE DIE SET AGEDIE = AGECLI, FPADIE = FPACLI FROM CLI INNER JOIN DIE ON CODCLI = CLIDIE WHERE CODDIE = 1 AND (FPACLI <> FPADIE OR AGECLI <> AGEDIE)", "", False, True)

        End If

        ' Same closing bookkeeping as the other steps: the stored version loses its 'X' marker,
        ' and MiVersion becomes the base for the next step.
        MiVersion = laversion
        Sql("UPDATE VERSION SET VER = '" & laversion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & laversion & " actualizada"
        Application.DoEvents()

    End Sub

#End Region 'VERSIONES

End Class
