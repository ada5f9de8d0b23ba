' Four database upgrade steps on the startup form, each moving the stored schema version up by
' exactly one. Every step follows the same path: it derives the next version string from MiVersion
' and marks the VERSION row with an X-prefixed copy of the current version. It then shows progress
' in Abriendo and logs through Depura, runs its DDL through Datos.Sql, and only then writes the
' new version to both MiVersion and the VERSION table. The SqlServer flag picks the DDL dialect
' and decides whether the detail views are rebuilt. The steps must run in ascending order, because
' each reads the MiVersion left by the previous one, and 578_579 drops the columns that 577_578
' adds.
Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

    Public Sub Version_580_581()
        Dim VerNu As String, MiVerNu As Integer
        ' MiVersion is read as a two-character prefix followed by a three-digit number. For
        ' example, "AB580" gives Mid(...,3,3) = "580", Val = 580, +1 = 581, so VerNu = "AB" &
        ' "581" = "AB581". Format "000" pads small values, so 7 becomes "007". A value of 999
        ' would give "1000" and make the string one character longer.
        MiVerNu = Val(Mid(MiVersion, 3, 3)) + 1
        VerNu = Mid(MiVersion, 1, 2) & Format(MiVerNu, "000")

        'La primera vez borramos y cargamos la versión orginal para volver a lanzarlas
        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        ' The log line records the catalog being upgraded, so that a failure while the row holds
        ' the X-prefixed version can be traced to a specific database.
        Depura("Actualizando versión " & MiVersion & " a " & VerNu & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ")" & " Actualizando versión " & MiVersion & " a " & VerNu & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        ' DoEvents lets the label and the wait cursor repaint before the ALTER statements block
        ' the UI thread.
        Application.DoEvents()

        ' The error handler is switched on only when Iniciando7 is set. In that case a failing
        ' ALTER, such as a column that already exists, is skipped and the version is still
        ' written. Otherwise an error leaves the sub before the final UPDATE, and the VERSION row
        ' keeps the X-prefixed value.
        If Iniciando7 Then On Error Resume Next

        ' On SQL Server the new columns are NOT NULL with DEFAULT 0, so existing CCO rows receive
        ' 0. The other branch adds nullable columns with no default, which leaves existing rows
        ' NULL there.
        If SqlServer Then
            Dim Sql As String
            Sql = Arregla_Sql("ALTER TABLE CCO ADD PHORCCO DECIMAL NOT NULL DEFAULT 0")
            Datos.Sql(Sql, "", False, True)
            Sql = Arregla_Sql("ALTER TABLE CCO ADD PMATCCO DECIMAL NOT NULL DEFAULT 0")
            Datos.Sql(Sql, "", False, True)
        Else
            Dim Sql As String
            Sql = Arregla_Sql("ALTER TABLE CCO ADD PHORCCO DECIMAL")
            Datos.Sql(Sql, "", False, True)
            Sql = Arregla_Sql("ALTER TABLE CCO ADD PMATCCO DECIMAL")
            Datos.Sql(Sql, "", False, True)
        End If

        ' MiVersion is updated in memory as well as in the table, so the next step computes its
        ' own target from this one's result.
        MiVersion = VerNu
        Datos.Sql("UPDATE VERSION SET VER = '" & VerNu & "'", "", False, True)

        ' The final label replaces the catalog-prefixed progress text. The cursor is not reset
        ' here.
        Abriendo.Text = "Nueva versión " & VerNu & " actualizada"
        Application.DoEvents()
    End Sub
    Public Sub Version_579_580()
        Dim VerNu As String, MiVerNu As Integer
        ' The same derivation as in the other steps: the prefix is kept and the three-digit part
        ' goes up by one.
        MiVerNu = Val(Mid(MiVersion, 3, 3)) + 1
        VerNu = Mid(MiVersion, 1, 2) & Format(MiVerNu, "000")

        'La primera vez borramos y cargamos la versión orginal para volver a lanzarlas
        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & VerNu & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ")" & " Actualizando versión " & MiVersion & " a " & VerNu & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        ' Only under Iniciando7 will a failing ALTER, for example when OBSINM already exists, be
        ' skipped instead of stopping before the version write.
        If Iniciando7 Then On Error Resume Next

        Dim Sql As String
        ' This single statement is sent the same way on both engines. Like every ALTER and DROP
        ' TABLE in this file, it goes through Arregla_Sql first, while the view and version
        ' statements go to Datos.Sql unchanged.
        Sql = Arregla_Sql("ALTER TABLE INM ADD OBSINM MEMO")
        Datos.Sql(Sql, "", False, True)

        ' The version is committed only after the column add, so a run that stops early leaves the
        ' X-prefixed marker in VERSION.
        MiVersion = VerNu
        Datos.Sql("UPDATE VERSION SET VER = '" & VerNu & "'", "", False, True)

        Abriendo.Text = "Nueva versión " & VerNu & " actualizada"
        Application.DoEvents()
    End Sub
    Public Sub Version_578_579()
        Dim VerNu As String
        Dim MiVerNu As Integer
        ' The target version is derived from MiVersion, so this step relies on Version_577_578
        ' having already advanced it.
        MiVerNu = Val(Mid(MiVersion, 3, 3)) + 1
        VerNu = Mid(MiVersion, 1, 2) & Format(MiVerNu, "000")

        'La primera vez borramos y cargamos la versión orginal para volver a lanzarlas
        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & VerNu & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ")" & " Actualizando versión " & MiVersion & " a " & VerNu & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        ' Under Iniciando7, a DROP COLUMN that fails because the column is already gone is
        ' skipped, and the remaining drops still run.
        If Iniciando7 Then On Error Resume Next

        Dim Sql As String

        ' Removes the SUB column that Version_577_578 added to each of the eight header tables
        ' (Crc, Cpc, Cac, Cfc, Crp, Cpp, Cap, Cfp), one statement per table.
        Sql = Arregla_Sql("ALTER TABLE Crc DROP COLUMN SUBCRC")
        Datos.Sql(Sql, "", False, True)
        Sql = Arregla_Sql("ALTER TABLE Cpc DROP COLUMN SUBCPC")
        Datos.Sql(Sql, "", False, True)
        Sql = Arregla_Sql("ALTER TABLE Cac DROP COLUMN SUBCAC")
        Datos.Sql(Sql, "", False, True)
        Sql = Arregla_Sql("ALTER TABLE Cfc DROP COLUMN SUBCFC")
        Datos.Sql(Sql, "", False, True)
        Sql = Arregla_Sql("ALTER TABLE Crp DROP COLUMN SUBCRP")
        Datos.Sql(Sql, "", False, True)
        Sql = Arregla_Sql("ALTER TABLE Cpp DROP COLUMN SUBCPP")
        Datos.Sql(Sql, "", False, True)
        Sql = Arregla_Sql("ALTER TABLE Cap DROP COLUMN SUBCAP")
        Datos.Sql(Sql, "", False, True)
        Sql = Arregla_Sql("ALTER TABLE Cfp DROP COLUMN SUBCFP")
        Datos.Sql(Sql, "", False, True)

        ' The views are rebuilt on SQL Server only, after the drops. A SELECT * view keeps the
        ' column list it was created with, so it must be recreated to stop exposing the dropped
        ' SUB columns.
        Dim VIEW_NAME As String
        If SqlServer Then
            VIEW_NAME = "VI_CRC_DRC" 'Creamos la relacion
            ' Dropping the view first, only when sysobjects lists a view (type 'V') of that name,
            ' lets CREATE VIEW succeed whether or not the view already exists.
            Datos.Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & VIEW_NAME & "' AND TYPE = 'V') DROP VIEW " & VIEW_NAME & " ", "", False, True)
            ' Each header table is joined to its detail table on three keys: document, type and
            ' number. The first four pairs match the number against a CDC column.
            Datos.Sql("CREATE VIEW " & VIEW_NAME & " AS SELECT * FROM CRC INNER JOIN DRC ON CRC.DOCCRC = DRC.DOCDRC AND CRC.TIPCRC = DRC.TIPDRC AND CRC.NUMCRC = DRC.CDCDRC ", "", False, True)
            VIEW_NAME = "VI_CPC_DPC" 'Creamos la relacion
            Datos.Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & VIEW_NAME & "' AND TYPE = 'V') DROP VIEW " & VIEW_NAME & " ", "", False, True)
            Datos.Sql("CREATE VIEW " & VIEW_NAME & " AS SELECT * FROM CPC INNER JOIN DPC ON CPC.DOCCPC = DPC.DOCDPC AND CPC.TIPCPC = DPC.TIPDPC AND CPC.NUMCPC = DPC.CDCDPC ", "", False, True)
            VIEW_NAME = "VI_CAC_DAC" 'Creamos la relacion
            Datos.Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & VIEW_NAME & "' AND TYPE = 'V') DROP VIEW " & VIEW_NAME & " ", "", False, True)
            Datos.Sql("CREATE VIEW " & VIEW_NAME & " AS SELECT * FROM CAC INNER JOIN DAC ON CAC.DOCCAC = DAC.DOCDAC AND CAC.TIPCAC = DAC.TIPDAC AND CAC.NUMCAC = DAC.CDCDAC ", "", False, True)
            VIEW_NAME = "VI_CFC_DFC" 'Creamos la relacion
            Datos.Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & VIEW_NAME & "' AND TYPE = 'V') DROP VIEW " & VIEW_NAME & " ", "", False, True)
            Datos.Sql("CREATE VIEW " & VIEW_NAME & " AS SELECT * FROM CFC INNER JOIN DFC ON CFC.DOCCFC = DFC.DOCDFC AND CFC.TIPCFC = DFC.TIPDFC AND CFC.NUMCFC = DFC.CDCDFC ", "", False, True)

            ' The last four pairs match the header number against a CDP column instead of CDC.
            VIEW_NAME = "VI_CRP_DRP" 'Creamos la relacion
            Datos.Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & VIEW_NAME & "' AND TYPE = 'V') DROP VIEW " & VIEW_NAME & " ", "", False, True)
            Datos.Sql("CREATE VIEW " & VIEW_NAME & " AS SELECT * FROM CRP INNER JOIN DRP ON CRP.DOCCRP = DRP.DOCDRP AND CRP.TIPCRP = DRP.TIPDRP AND CRP.NUMCRP = DRP.CDPDRP ", "", False, True)
            VIEW_NAME = "VI_CPP_DPP" 'Creamos la relacion
            Datos.Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & VIEW_NAME & "' AND TYPE = 'V') DROP VIEW " & VIEW_NAME & " ", "", False, True)
            Datos.Sql("CREATE VIEW " & VIEW_NAME & " AS SELECT * FROM CPP INNER JOIN DPP ON CPP.DOCCPP = DPP.DOCDPP AND CPP.TIPCPP = DPP.TIPDPP AND CPP.NUMCPP = DPP.CDPDPP ", "", False, True)
            VIEW_NAME = "VI_CAP_DAP" 'Creamos la relacion
            Datos.Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & VIEW_NAME & "' AND TYPE = 'V') DROP VIEW " & VIEW_NAME & " ", "", False, True)
            Datos.Sql("CREATE VIEW " & VIEW_NAME & " AS SELECT * FROM CAP INNER JOIN DAP ON CAP.DOCCAP = DAP.DOCDAP AND CAP.TIPCAP = DAP.TIPDAP AND CAP.NUMCAP = DAP.CDPDAP ", "", False, True)
            VIEW_NAME = "VI_CFP_DFP" 'Creamos la relacion
            Datos.Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & VIEW_NAME & "' AND TYPE = 'V') DROP VIEW " & VIEW_NAME & " ", "", False, True)
            Datos.Sql("CREATE VIEW " & VIEW_NAME & " AS SELECT * FROM CFP INNER JOIN DFP ON CFP.DOCCFP = DFP.DOCDFP AND CFP.TIPCFP = DFP.TIPDFP AND CFP.NUMCFP = DFP.CDPDFP ", "", False, True)
        End If
        ' FSUB is dropped on both engines, after the views have been recreated.
        Sql = Arregla_Sql("DROP TABLE FSUB")
        Datos.Sql(Sql, "", False, True)

        ' The version is written last, so that it reflects a run that reached the end of the DDL.
        MiVersion = VerNu
        Datos.Sql("UPDATE VERSION SET VER = '" & VerNu & "'", "", False, True)

        Abriendo.Text = "Nueva versión " & VerNu & " actualizada"
        Application.DoEvents()
    End Sub
    Public Sub Version_577_578()
        Dim VerNu As String
        Dim MiVerNu As Integer
        ' Same next-version derivation as above. For example, a three-digit part of 577 yields
        ' 578.
        MiVerNu = Val(Mid(MiVersion, 3, 3)) + 1
        VerNu = Mid(MiVersion, 1, 2) & Format(MiVerNu, "000")

        'La primera vez borramos y cargamos la versión orginal para volver a lanzarlas
        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & VerNu & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ")" & " Actualizando versión " & MiVersion & " a " & VerNu & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        ' Under Iniciando7, an ALTER that fails because the column already exists is skipped, and
        ' the remaining tables are still altered.
        If Iniciando7 Then On Error Resume Next

        Dim Sql As String

        ' Adds a nullable CHAR(2) SUB column with no default to each of the eight header tables.
        ' Existing rows hold NULL in it.
        Sql = Arregla_Sql("ALTER TABLE Crc ADD SUBCRC CHAR(2)")
        Datos.Sql(Sql, "", False, True)
        Sql = Arregla_Sql("ALTER TABLE Cpc ADD SUBCPC CHAR(2)")
        Datos.Sql(Sql, "", False, True)
        Sql = Arregla_Sql("ALTER TABLE Cac ADD SUBCAC CHAR(2)")
        Datos.Sql(Sql, "", False, True)
        Sql = Arregla_Sql("ALTER TABLE Cfc ADD SUBCFC CHAR(2)")
        Datos.Sql(Sql, "", False, True)
        Sql = Arregla_Sql("ALTER TABLE Crp ADD SUBCRP CHAR(2)")
        Datos.Sql(Sql, "", False, True)
        Sql = Arregla_Sql("ALTER TABLE Cpp ADD SUBCPP CHAR(2)")
        Datos.Sql(Sql, "", False, True)
        Sql = Arregla_Sql("ALTER TABLE Cap ADD SUBCAP CHAR(2)")
        Datos.Sql(Sql, "", False, True)
        Sql = Arregla_Sql("ALTER TABLE Cfp ADD SUBCFP CHAR(2)")
        Datos.Sql(Sql, "", False, True)

        Dim VIEW_NAME As String
        ' The views are recreated right after the columns are added, because SQL Server fixes the
        ' column list of a SELECT * view when the view is created. Without this step, the new SUB
        ' columns would not appear through the views.
        If SqlServer Then
            VIEW_NAME = "VI_CRC_DRC" 'Creamos la relacion
            ' The drop-if-exists guard lets the step run again on a database where the views
            ' already exist.
            Datos.Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & VIEW_NAME & "' AND TYPE = 'V') DROP VIEW " & VIEW_NAME & " ", "", False, True)
            Datos.Sql("CREATE VIEW " & VIEW_NAME & " AS SELECT * FROM CRC INNER JOIN DRC ON CRC.DOCCRC = DRC.DOCDRC AND CRC.TIPCRC = DRC.TIPDRC AND CRC.NUMCRC = DRC.CDCDRC ", "", False, True)
            VIEW_NAME = "VI_CPC_DPC" 'Creamos la relacion
            Datos.Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & VIEW_NAME & "' AND TYPE = 'V') DROP VIEW " & VIEW_NAME & " ", "", False, True)
            Datos.Sql("CREATE VIEW " & VIEW_NAME & " AS SELECT * FROM CPC INNER JOIN DPC ON CPC.DOCCPC = DPC.DOCDPC AND CPC.TIPCPC = DPC.TIPDPC AND CPC.NUMCPC = DPC.CDCDPC ", "", False, True)
            VIEW_NAME = "VI_CAC_DAC" 'Creamos la relacion
            Datos.Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & VIEW_NAME & "' AND TYPE = 'V') DROP VIEW " & VIEW_NAME & " ", "", False, True)
            Datos.Sql("CREATE VIEW " & VIEW_NAME & " AS SELECT * FROM CAC INNER JOIN DAC ON CAC.DOCCAC = DAC.DOCDAC AND CAC.TIPCAC = DAC.TIPDAC AND CAC.NUMCAC = DAC.CDCDAC ", "", False, True)
            VIEW_NAME = "VI_CFC_DFC" 'Creamos la relacion
            Datos.Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & VIEW_NAME & "' AND TYPE = 'V') DROP VIEW " & VIEW_NAME & " ", "", False, True)
            Datos.Sql("CREATE VIEW " & VIEW_NAME & " AS SELECT * FROM CFC INNER JOIN DFC ON CFC.DOCCFC = DFC.DOCDFC AND CFC.TIPCFC = DFC.TIPDFC AND CFC.NUMCFC = DFC.CDCDFC ", "", False, True)

            VIEW_NAME = "VI_CRP_DRP" 'Creamos la relacion
            Datos.Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & VIEW_NAME & "' AND TYPE = 'V') DROP VIEW " & VIEW_NAME & " ", "", False, True)
            ' The payment-side pairs join on the CDP detail column, the same as the definitions
            ' rebuilt in Version_578_579.
            Datos.Sql("CREATE VIEW " & VIEW_NAME & " AS SELECT * FROM CRP INNER JOIN DRP ON CRP.DOCCRP = DRP.DOCDRP AND CRP.TIPCRP = DRP.TIPDRP AND CRP.NUMCRP = DRP.CDPDRP ", "", False, True)
            VIEW_NAME = "VI_CPP_DPP" 'Creamos la relacion
            Datos.Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & VIEW_NAME & "' AND TYPE = 'V') DROP VIEW " & VIEW_NAME & " ", "", False, True)
            Datos.Sql("CREATE VIEW " & VIEW_NAME & " AS SELECT * FROM CPP INNER JOIN DPP ON CPP.DOCCPP = DPP.DOCDPP AND CPP.TIPCPP = DPP.TIPDPP AND CPP.NUMCPP = DPP.CDPDPP ", "", False, True)
            VIEW_NAME = "VI_CAP_DAP" 'Creamos la relacion
            Datos.Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & VIEW_NAME & "' AND TYPE = 'V') DROP VIEW " & VIEW_NAME & " ", "", False, True)
            Datos.Sql("CREATE VIEW " & VIEW_NAME & " AS SELECT * FROM CAP INNER JOIN DAP ON CAP.DOCCAP = DAP.DOCDAP AND CAP.TIPCAP = DAP.TIPDAP AND CAP.NUMCAP = DAP.CDPDAP ", "", False, True)
            VIEW_NAME = "VI_CFP_DFP" 'Creamos la relacion
            Datos.Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & VIEW_NAME & "' AND TYPE = 'V') DROP VIEW " & VIEW_NAME & " ", "", False, True)
            Datos.Sql("CREATE VIEW " & VIEW_NAME & " AS SELECT * FROM CFP INNER JOIN DFP ON CFP.DOCCFP = DFP.DOCDFP AND CFP.TIPCFP = DFP.TIPDFP AND CFP.NUMCFP = DFP.CDPDFP ", "", False, True)
        End If
        ' Only after the columns and views are in place are MiVersion and the VERSION row advanced
        ' to the new version.
        MiVersion = VerNu
        Datos.Sql("UPDATE VERSION SET VER = '" & VerNu & "'", "", False, True)

        Abriendo.Text = "Nueva versión " & VerNu & " actualizada"
        Application.DoEvents()
    End Sub

End Class
