' Schema upgrade steps that each move the database forward by exactly one version number. Every
' step follows the same sequence: it derives the next version from MiVersion and marks the VERSION
' row with an "X" prefix. It then logs the change, shows progress on Abriendo and runs its DDL
' through Sql, often passing it through Arregla_Sql first. Some steps also rebuild views with
' Version8.Views. Finally it stores the new version in both MiVersion and the VERSION table.
' Because each step reads MiVersion as it was left by the previous one, the steps must run in
' ascending order, one after another.
Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form


    Sub Version_1148_1149()

        Dim version_nueva As String
        Dim version_inc As Integer
        Dim sSql1 As String

        ' Characters 3 to 6 of MiVersion are read as the number and the first two are kept as a
        ' prefix. For example, "AB1148" gives 1148 + 1 = 1149, which is zero-padded back to
        ' "AB1149".
        version_inc = Val(Mid(MiVersion, 3, 4)) + 1
        version_nueva = Mid(MiVersion, 1, 2) & Format(version_inc, "0000")

        ' The VERSION row is stamped with "X" plus the old version before any change runs and is
        ' only overwritten after all of them. A step that stops partway therefore leaves the
        ' X-prefixed value instead of either real version.
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & version_nueva & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & version_nueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        ' Lets the form repaint the label and cursor before the long-running statements start.
        Application.DoEvents()
        ' When Iniciando7 is set, a failing statement skips to the next one. An ALTER that adds a
        ' column which already exists then does not stop the rest of the step. Without this, any
        ' error raised out of Sql ends the step before the new version is written.
        If Iniciando7 Then On Error Resume Next

        ' There is no WHERE clause, so every CFGTRI row is rewritten. The description is cast to
        ' VARCHAR(8000) before REPLACE is applied to it.
        Sql("UPDATE CFGTRI SET DESCFGTRI = REPLACE(CAST (DESCFGTRI AS VARCHAR(8000)), 'CORRIJE', 'CORRIGE')", "", False, True)

        sSql1 = "ALTER TABLE WDPE ADD CAJWDPE INTEGER"
        Sql(Arregla_Sql(sSql1), "", False, True)

        sSql1 = "ALTER TABLE WDPE ADD UNICAJWDPE DECIMAL"
        Sql(Arregla_Sql(sSql1), "", False, True)

        If SqlServer Then
            ' Views are rebuilt only on SQL Server and only when WDPE holds at least one row. An
            ' empty WDPE gives a count of 0 and skips the rebuild.
            If Sel("SELECT COUNT(*) FROM WDPE", "", "", False, False, "", "", False).Tables(0).Rows(0)(0) > 0 Then Version8.Views()
        End If

        ' MiVersion is updated before the table write so that the next step in the sequence
        ' computes its target from the new value.
        MiVersion = version_nueva
        Sql("UPDATE VERSION SET VER = '" & version_nueva & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & version_nueva & " actualizada"
        Application.DoEvents()

    End Sub


    Sub Version_1147_1148()

        Dim version_nueva As String
        Dim version_inc As Integer
        Dim sSql1 As String
        Dim i As Short

        version_inc = Val(Mid(MiVersion, 3, 4)) + 1
        version_nueva = Mid(MiVersion, 1, 2) & Format(version_inc, "0000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & version_nueva & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & version_nueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        ' Adds twenty numbered columns named X01DIEMODE through X20DIEMODE. Format(i, "00") keeps
        ' two digits, so i = 7 gives "X07DIEMODE".
        For i = 1 To 20
            sSql1 = "ALTER TABLE DIEMODE ADD X" & Format(i, "00") & "DIEMODE DECIMAL"
            Sql(Arregla_Sql(sSql1), "", False, True)
        Next

        ' Views are rebuilt only when either size option flag is on. Otherwise the new DIEMODE
        ' columns are added but no view is refreshed.
        If Glo_Tallas Or Glo_TallasTPV Then
            Version8.Views()
        End If

        MiVersion = version_nueva
        Sql("UPDATE VERSION SET VER = '" & version_nueva & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & version_nueva & " actualizada"
        Application.DoEvents()

    End Sub


    Sub Version_1146_1147()

        Dim version_nueva As String
        Dim version_inc As Integer
        Dim sSql1 As String
        Dim ds As DataSet

        version_inc = Val(Mid(MiVersion, 3, 4)) + 1
        version_nueva = Mid(MiVersion, 1, 2) & Format(version_inc, "0000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & version_nueva & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & version_nueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        ' These width changes go to Sql directly, without Arregla_Sql, so the text is sent exactly
        ' as written here.
        Sql("ALTER TABLE CLI ALTER COLUMN PROCLI VARCHAR(35)", "", False, True)
        Sql("ALTER TABLE DIE ALTER COLUMN PREDIE VARCHAR(35)", "", False, True)
        Sql("ALTER TABLE FAUCLI ALTER COLUMN PROCLI VARCHAR(35)", "", False, True)
        Sql("ALTER TABLE FAUDIE ALTER COLUMN PREDIE VARCHAR(35)", "", False, True)

        Sql("ALTER TABLE PRO ALTER COLUMN PROPRO VARCHAR(35)", "", False, True)
        Sql("ALTER TABLE DIP ALTER COLUMN PREDIP VARCHAR(35)", "", False, True)
        Sql("ALTER TABLE FAUPRO ALTER COLUMN PROPRO VARCHAR(35)", "", False, True)
        Sql("ALTER TABLE FAUDIP ALTER COLUMN PREDIP VARCHAR(35)", "", False, True)

        Sql("ALTER TABLE CCO ALTER COLUMN PROCCO VARCHAR(35)", "", False, True)
        Sql("ALTER TABLE CPO ALTER COLUMN PROCPO VARCHAR(35)", "", False, True)

        Sql("ALTER TABLE ETI ALTER COLUMN PROETI VARCHAR(35)", "", False, True)
        Sql("ALTER TABLE ETIEAN ALTER COLUMN PROETI VARCHAR(35)", "", False, True)

        Sql("ALTER TABLE COND ALTER COLUMN PRVCOND VARCHAR(35)", "", False, True)
        Sql("ALTER TABLE ETIP ALTER COLUMN PRVETIP VARCHAR(35)", "", False, True)

        ' STOCK DESDE STOCKS DE CLIENTE
        ds = Sel("SELECT * FROM DPP WHERE 1=0", "", "", False, False, "", "", False)
        ' The WHERE 1=0 query returns no rows but still carries the column list. IndexOf gives -1
        ' when F_PESBDPP is absent, in which case every DRC, DPC, DAC and DFC column below and the
        ' view rebuild are skipped.
        If ds.Tables(0).Columns.IndexOf("F_PESBDPP") <> -1 Then
            sSql1 = "ALTER TABLE DRC ADD A_ENV2DRC VARCHAR(5)"
            Sql(Arregla_Sql(sSql1), "", False, True)
            sSql1 = "ALTER TABLE DRC ADD A_PENVDRC DECIMAL"
            Sql(Arregla_Sql(sSql1), "", False, True)
            sSql1 = "ALTER TABLE DRC ADD A_CAN2DRC DECIMAL"
            Sql(Arregla_Sql(sSql1), "", False, True)

            sSql1 = "ALTER TABLE DPC ADD A_ENV2DPC VARCHAR(5)"
            Sql(Arregla_Sql(sSql1), "", False, True)
            sSql1 = "ALTER TABLE DPC ADD A_PENVDPC DECIMAL"
            Sql(Arregla_Sql(sSql1), "", False, True)
            sSql1 = "ALTER TABLE DPC ADD A_CAN2DPC DECIMAL"
            Sql(Arregla_Sql(sSql1), "", False, True)

            sSql1 = "ALTER TABLE DAC ADD A_CAN2DAC DECIMAL"
            Sql(Arregla_Sql(sSql1), "", False, True)
            sSql1 = "ALTER TABLE DFC ADD A_CAN2DFC DECIMAL"
            Sql(Arregla_Sql(sSql1), "", False, True)

            ' Views are refreshed only on SQL Server and only inside the F_PESBDPP branch.
            If SqlServer Then Version8.Views()
        End If

        MiVersion = version_nueva
        Sql("UPDATE VERSION SET VER = '" & version_nueva & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & version_nueva & " actualizada"
        Application.DoEvents()

    End Sub


    Sub Version_1145_1146()

        Dim version_nueva As String
        Dim version_inc As Integer
        Dim ds As DataSet

        version_inc = Val(Mid(MiVersion, 3, 4)) + 1
        version_nueva = Mid(MiVersion, 1, 2) & Format(version_inc, "0000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & version_nueva & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & version_nueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        ' STOCK DESDE STOCKS DE CLIENTE
        ds = Sel("SELECT * FROM DPP WHERE 1=0", "", "", False, False, "", "", False)
        ' Uses the same schema probe as the next step: the three DPP columns are added only where
        ' F_PESBDPP already exists.
        If ds.Tables(0).Columns.IndexOf("F_PESBDPP") <> -1 Then
            ' These three ALTERs are sent without Arregla_Sql, unlike the column additions in the
            ' neighbouring steps.
            Sql("ALTER TABLE DPP ADD F_CPALDPP CHAR(5)", "", False, True)
            Sql("ALTER TABLE DPP ADD F_NPALDPP DECIMAL", "", False, True)
            Sql("ALTER TABLE DPP ADD F_ORIDPP VARCHAR(50)", "", False, True)

            If SqlServer Then Version8.Views()
        End If

        MiVersion = version_nueva
        Sql("UPDATE VERSION SET VER = '" & version_nueva & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & version_nueva & " actualizada"
        Application.DoEvents()

    End Sub


    Sub Version_1144_1145()

        Dim version_nueva As String
        Dim version_inc As Integer
        Dim sSql1 As String

        version_inc = Val(Mid(MiVersion, 3, 4)) + 1
        version_nueva = Mid(MiVersion, 1, 2) & Format(version_inc, "0000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & version_nueva & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & version_nueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        sSql1 = "ALTER TABLE CPO ADD DISCLICPO DECIMAL"
        Sql(Arregla_Sql(sSql1), "", False, True)

        ' The MEMO column type is written here as is and handed to Arregla_Sql before execution.
        sSql1 = "ALTER TABLE HCLI ADD ACCHCLI MEMO"
        Sql(Arregla_Sql(sSql1), "", False, True)
        sSql1 = "ALTER TABLE HCLI ADD SEGCORHCLI MEMO"
        Sql(Arregla_Sql(sSql1), "", False, True)

        sSql1 = "ALTER TABLE HCLI ADD EFISNHCLI CHAR(1)"
        Sql(Arregla_Sql(sSql1), "", False, True)
        sSql1 = "ALTER TABLE HCLI ADD ACCSNHCLI CHAR(1)"
        Sql(Arregla_Sql(sSql1), "", False, True)
        sSql1 = "ALTER TABLE HCLI ADD SEGPREHCLI MEMO"
        Sql(Arregla_Sql(sSql1), "", False, True)

        ' Unlike the other steps, this one rebuilds the views unconditionally, on any database.
        Version8.Views()

        MiVersion = version_nueva
        Sql("UPDATE VERSION SET VER = '" & version_nueva & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & version_nueva & " actualizada"
        Application.DoEvents()

    End Sub


    Sub Version_1143_1144()

        Dim version_nueva As String
        Dim version_inc As Integer
        Dim sSql1 As String

        version_inc = Val(Mid(MiVersion, 3, 4)) + 1
        version_nueva = Mid(MiVersion, 1, 2) & Format(version_inc, "0000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & version_nueva & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & version_nueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next


        ' PRO - MAQUINAS - WEBS
        If Not Se_Sustituye_Tabla("PRO") Then
            ' The two PRO web columns are added only when Se_Sustituye_Tabla("PRO") returns False.
            sSql1 = "ALTER TABLE PRO ADD WEBPASPRO CHAR(10)"
            Sql(Arregla_Sql(sSql1), "", False, True)
            sSql1 = "ALTER TABLE PRO ADD WEBFRMPRO CHAR(10)"
            Sql(Arregla_Sql(sSql1), "", False, True)
        End If

        ' WDPE
        sSql1 = "ALTER TABLE WDPE ADD CANSERWDPE DECIMAL"
        ' The WDPE column is added regardless of the PRO check above.
        Sql(Arregla_Sql(sSql1), "", False, True)

        MiVersion = version_nueva
        Sql("UPDATE VERSION SET VER = '" & version_nueva & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & version_nueva & " actualizada"
        Application.DoEvents()

    End Sub


    Sub Version_1142_1143()

        Dim version_nueva As String
        Dim version_inc As Integer
        Dim sSql1 As String

        version_inc = Val(Mid(MiVersion, 3, 4)) + 1
        version_nueva = Mid(MiVersion, 1, 2) & Format(version_inc, "0000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & version_nueva & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & version_nueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next


        ' COBAGE
        sSql1 = "CREATE TABLE COBAGE ( NUMCOBAGE INTEGER NOT NULL ,  AGECOBAGE INTEGER NOT NULL , FECCOBAGE DATE NOT NULL , OBSCOBAGE TEXT )"
        ' Creates COBAGE, which has no key yet; the key is added right after, with a form that
        ' depends on the database.
        Sql(Arregla_Sql(sSql1), "", False, True)
        If SqlServer Then
            ' On SQL Server NUMCOBAGE becomes a clustered primary key. On any other database a
            ' unique index with the same name gives the same uniqueness on NUMCOBAGE.
            Sql("ALTER TABLE [COBAGE] WITH NOCHECK ADD CONSTRAINT [I_COBAGE] PRIMARY KEY CLUSTERED ([NUMCOBAGE]) ON [PRIMARY]", "", False, True)
        Else
            Sql("CREATE UNIQUE INDEX [I_COBAGE] ON [COBAGE]([NUMCOBAGE])", "", False, True)
        End If

        ' DOBAGE
        sSql1 = "CREATE TABLE DOBAGE ( NUMDOBAGE INTEGER NOT NULL ,  LINDOBAGE INTEGER NOT NULL ,  PRODOBAGE INTEGER NOT NULL ,  NOMDOBAGE VARCHAR(50) ,  CLIDOBAGE INTEGER NOT NULL ,  DIEDOBAGE INTEGER NOT NULL ,  DDIDOBAGE VARCHAR(50) , ENVDOBAGE CHAR(2) ,  NENVDOBAGE VARCHAR(100) ,  ARTEDOBAGE VARCHAR(15) NOT NULL , DESEDOBAGE VARCHAR(65) , FAMEDOBAGE INTEGER NOT NULL , NFAMDOBAGE VARCHAR(65) , OBJDOBAGE DECIMAL , OBJADOBAGE DECIMAL , CAJEDOBAGE DECIMAL , UNIEDOBAGE DECIMAL , CANEDOBAGE DECIMAL , PESEDOBAGE DECIMAL , COSEDOBAGE DECIMAL , PREEDOBAGE DECIMAL , PREFDOBAGE DECIMAL , ROTDOBAGE CHAR(1) ,  ESTDOBAGE CHAR(1) ,  CRCPDOBAGE INTEGER ,  )"
        ' DOBAGE holds lines of a document, so rows are identified by the document number together
        ' with the line number.
        Sql(Arregla_Sql(sSql1), "", False, True)
        If SqlServer Then
            ' The composite key (NUMDOBAGE, LINDOBAGE) lets many lines share one document number
            ' while each pair stays unique. The non-SQL Server branch enforces this with a unique
            ' index instead.
            Sql("ALTER TABLE [DOBAGE] WITH NOCHECK ADD CONSTRAINT [I_DOBAGE] PRIMARY KEY CLUSTERED ([NUMDOBAGE],[LINDOBAGE]) ON [PRIMARY]", "", False, True)
        Else
            Sql("CREATE UNIQUE INDEX [I_DOBAGE] ON [DOBAGE]([NUMDOBAGE],[LINDOBAGE])", "", False, True)
        End If


        ' The version is advanced even when a CREATE above failed under the error handler, because
        ' no result is checked.
        MiVersion = version_nueva
        Sql("UPDATE VERSION SET VER = '" & version_nueva & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & version_nueva & " actualizada"
        Application.DoEvents()

    End Sub


    Sub Version_1141_1142()

        Dim version_nueva As String
        Dim version_inc As Integer
        Dim sSql1 As String

        Dim st As String

        version_inc = Val(Mid(MiVersion, 3, 4)) + 1
        version_nueva = Mid(MiVersion, 1, 2) & Format(version_inc, "0000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & version_nueva & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & version_nueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        ' NUEVA FUNCION PESO_CAJA
        If SqlServer Then
            ' FN_PESO_CAJA is created only on SQL Server; other databases get no such function
            ' from this step.
            st = "FN_PESO_CAJA"
            ' The function is dropped first if SYSOBJECTS lists it with type 'FN', because CREATE
            ' FUNCTION fails when the name already exists. This makes the step repeatable.
            Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & st & "' AND TYPE = 'FN') DROP FUNCTION " & st & " ", "", False, True)
            ' The body returns 0 for any article, lot and warehouse, so callers get a
            ' DECIMAL(16,4) zero until the function is redefined.
            sSql1 = "CREATE FUNCTION " & st & " (@ART VARCHAR(15), @LOT VARCHAR(20), @ALM INTEGER) RETURNS DECIMAL(16,4)  WITH ENCRYPTION AS BEGIN  RETURN 0 END "
            Sql(sSql1, "", False, True)
        End If

        MiVersion = version_nueva
        ' Writing the plain new version, without the "X" prefix, is what marks this step as
        ' completed in the database.
        Sql("UPDATE VERSION SET VER = '" & version_nueva & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & version_nueva & " actualizada"
        Application.DoEvents()

    End Sub


End Class
