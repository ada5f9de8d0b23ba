' Upgrades the database schema one numbered version at a time, with one method per step. Every
' step follows the same frame: derive the next version text from the shared MiVersion, write an
' X-marked version into VERSION, run its DDL through Sql, then store the new version in both
' VERSION and MiVersion and show it in Abriendo. Each step computes its target from MiVersion
' rather than from its own name, and leaves MiVersion advanced. So the steps must run one after
' another in ascending order, each only when MiVersion holds its starting version. Much of the DDL
' depends on the SqlServer flag: views and primary keys are built only on SQL Server, and column
' defaults are added only there.
Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Drops and recreates the eight header/detail join views on SQL Server and makes no other
    ''' schema change. SQL Server fixes the column list of a SELECT * view when the view is created.
    ''' Recreating the views therefore makes them match the joined tables' current columns.
    ''' </summary>
    Public Sub Version_507_508()
        Dim VersionNumero As Integer
        Dim VersionTxt As String
        Dim SqlT As String

        ' Characters 3 to 5 of MiVersion hold the sequence number, and the first two are kept as a
        ' prefix. Example: a value "AB507" gives Mid "507", Val 507, plus one 508, and VersionTxt
        ' "AB508". Format "000" keeps the number three digits wide, so 9 becomes "009".
        VersionNumero = Val(Mid(MiVersion, 3, 3)) + 1
        VersionTxt = Mid(MiVersion, 1, 2) + Format(VersionNumero, "000")
        ' Marks the stored version with a leading X before any change is made. Only the closing
        ' UPDATE replaces it with the clean VersionTxt, so a run that stops partway leaves the
        ' X-marked value in VERSION.
        SqlT = "UPDATE VERSION SET VER = 'X" + MiVersion + "'"
        Sql(SqlT, "", False, True)
        Depura("Actualizando versión " + MiVersion + " a " + VersionTxt + "(" + Glo_Catalogo + ")", False)
        Abriendo.Text = "(" + Glo_Catalogo + ") Actualizando versión " + MiVersion + " a " + VersionTxt + ". Espere..."
        ' The wait cursor and DoEvents let the new status text repaint before the DDL runs. The
        ' cursor is not restored anywhere in this method.
        Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()
        ' Errors are ignored only while Iniciando7 is True. Then a failing statement, such as
        ' adding a column that already exists, is skipped and the step still records its new
        ' version. Otherwise an error raised here ends the method before the closing version
        ' update, leaving the X-marked value stored.
        If Iniciando7 = True Then On Error Resume Next

        ' Vistas cuentas contables
        If SqlServer = True Then
            Dim Viewname As String
            Dim Sqlt2 As String

            Viewname = "VI_CRC_DRC"
            ' Dropping any existing view first lets the following CREATE VIEW succeed on a rerun.
            ' The lookup is by name in sysobjects, restricted to objects of type V.
            Sqlt = "IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" + Viewname + "' AND TYPE = 'V') DROP VIEW " + Viewname + " "
            Sql(Sqlt, "", False, True)
            ' Pairs each CRC header row with its DRC detail rows on matching document and type,
            ' where the header's NUMCRC must equal the detail's CDCDRC.
            Sqlt2 = "CREATE VIEW " + Viewname + " AS SELECT * FROM CRC INNER JOIN DRC ON CRC.DOCCRC = DRC.DOCDRC AND CRC.TIPCRC = DRC.TIPDRC AND CRC.NUMCRC = DRC.CDCDRC " _
            + ""
            Sql(Sqlt2, "", False, True)

            Viewname = "VI_CPC_DPC"
            Sqlt = "IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" + Viewname + "' AND TYPE = 'V') DROP VIEW " + Viewname + " "
            Sql(Sqlt, "", False, True)
            Sqlt2 = "CREATE VIEW " + Viewname + " AS SELECT * FROM CPC INNER JOIN DPC ON CPC.DOCCPC = DPC.DOCDPC AND CPC.TIPCPC = DPC.TIPDPC AND CPC.NUMCPC = DPC.CDCDPC " _
            + ""
            Sql(Sqlt2, "", False, True)

            Viewname = "VI_CAC_DAC"
            Sqlt = "IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" + Viewname + "' AND TYPE = 'V') DROP VIEW " + Viewname + " "
            Sql(Sqlt, "", False, True)
            Sqlt2 = "CREATE VIEW " + Viewname + " AS SELECT * FROM CAC INNER JOIN DAC ON CAC.DOCCAC = DAC.DOCDAC AND CAC.TIPCAC = DAC.TIPDAC AND CAC.NUMCAC = DAC.CDCDAC " _
            + ""
            Sql(Sqlt2, "", False, True)

            Viewname = "VI_CFC_DFC"
            Sqlt = "IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" + Viewname + "' AND TYPE = 'V') DROP VIEW " + Viewname + " "
            Sql(Sqlt, "", False, True)
            Sqlt2 = "CREATE VIEW " + Viewname + " AS SELECT * FROM CFC INNER JOIN DFC ON CFC.DOCCFC = DFC.DOCDFC AND CFC.TIPCFC = DFC.TIPDFC AND CFC.NUMCFC = DFC.CDCDFC " _
            + ""
            Sql(Sqlt2, "", False, True)

            ' The four P views from here on join on the detail's CDP column (for example CDPDRP),
            ' where the four C views above use the CDC column.
            Viewname = "VI_CRP_DRP"
            Sqlt = "IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" + Viewname + "' AND TYPE = 'V') DROP VIEW " + Viewname + " "
            Sql(Sqlt, "", False, True)
            Sqlt2 = "CREATE VIEW " + Viewname + " AS SELECT * FROM CRP INNER JOIN DRP ON CRP.DOCCRP = DRP.DOCDRP AND CRP.TIPCRP = DRP.TIPDRP AND CRP.NUMCRP = DRP.CDPDRP " _
                + ""
            Sql(Sqlt2, "", False, True)

            Viewname = "VI_CPP_DPP"
            Sqlt = "IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" + Viewname + "' AND TYPE = 'V') DROP VIEW " + Viewname + " "
            Sql(Sqlt, "", False, True)
            Sqlt2 = "CREATE VIEW " + Viewname + " AS SELECT * FROM CPP INNER JOIN DPP ON CPP.DOCCPP = DPP.DOCDPP AND CPP.TIPCPP = DPP.TIPDPP AND CPP.NUMCPP = DPP.CDPDPP " _
                + ""
            Sql(Sqlt2, "", False, True)

            Viewname = "VI_CAP_DAP"
            Sqlt = "IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" + Viewname + "' AND TYPE = 'V') DROP VIEW " + Viewname + " "
            Sql(Sqlt, "", False, True)
            Sqlt2 = "CREATE VIEW " + Viewname + " AS SELECT * FROM CAP INNER JOIN DAP ON CAP.DOCCAP = DAP.DOCDAP AND CAP.TIPCAP = DAP.TIPDAP AND CAP.NUMCAP = DAP.CDPDAP " _
                + ""
            Sql(Sqlt2, "", False, True)

            Viewname = "VI_CFP_DFP"
            Sqlt = "IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" + Viewname + "' AND TYPE = 'V') DROP VIEW " + Viewname + " "
            Sql(Sqlt, "", False, True)
            Sqlt2 = "CREATE VIEW " + Viewname + " AS SELECT * FROM CFP INNER JOIN DFP ON CFP.DOCCFP = DFP.DOCDFP AND CFP.TIPCFP = DFP.TIPDFP AND CFP.NUMCFP = DFP.CDPDFP " _
                + ""
            Sql(Sqlt2, "", False, True)
        End If
        ' MiVersion advances only after all the DDL has been sent, so the next step method
        ' computes its own target from this new value.
        MiVersion = VersionTxt
        ' Overwrites the X-marked value written at the start, so a clean value in VERSION shows
        ' this step ran to the end.
        SqlT = "UPDATE VERSION SET VER = '" + VersionTxt + "'"
        Sql(SqlT, "", False, True)
        Abriendo.Text = "Nueva versión " + VersionTxt + " actualizada"
        System.Windows.Forms.Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Turns the I_CCO and I_DCO indexes into primary keys on SQL Server, then adds three decimal
    ''' columns, DT1DHO to DT3DHO, to DHO on every engine.
    ''' </summary>
    Public Sub Version_506_507()
        Dim VersionNumero As Integer
        Dim VersionTxt As String
        Dim SqlT As String

        VersionNumero = Val(Mid(MiVersion, 3, 3)) + 1
        VersionTxt = Mid(MiVersion, 1, 2) + Format(VersionNumero, "000")
        SqlT = "UPDATE VERSION SET VER = 'X" + MiVersion + "'"
        Sql(SqlT, "", False, True)
        Depura("Actualizando versión " + MiVersion + " a " + VersionTxt + "(" + Glo_Catalogo + ")", False)
        Abriendo.Text = "(" + Glo_Catalogo + ") Actualizando versión " + MiVersion + " a " + VersionTxt + ". Espere..."
        Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()
        If Iniciando7 = True Then On Error Resume Next

        ' Índices unívocos en las tablas de contabilidad particulares
        If SqlServer = True Then
            ' Runs only when no primary key named I_CCO exists yet. A plain index of that name is
            ' dropped first because the new constraint builds an index with the same name. Adding
            ' the key fails if CODCCO holds duplicate or null values.
            Sqlt = "IF NOT OBJECT_ID('I_CCO','PK') IS NOT NULL BEGIN " _
                + "  IF EXISTS (SELECT NAME FROM SYSINDEXES WHERE NAME = 'I_CCO') DROP INDEX [CCO].[I_CCO] " _
                + "   ALTER TABLE [CCO] WITH NOCHECK ADD CONSTRAINT [I_CCO] PRIMARY KEY CLUSTERED ([CODCCO]) ON [PRIMARY] END"
            Sql(Sqlt, "", False, True)
        End If
        If SqlServer = True Then
            ' Uses the same pattern for DCO, but the key is the pair CCODCO and LINDCO. Each pair
            ' must be unique, and neither column may be null, for the constraint to be added.
            Sqlt = "IF NOT OBJECT_ID('I_DCO','PK') IS NOT NULL BEGIN " _
                + "  IF EXISTS (SELECT NAME FROM SYSINDEXES WHERE NAME = 'I_DCO') DROP INDEX [DCO].[I_DCO] " _
                + "   ALTER TABLE [DCO] WITH NOCHECK ADD CONSTRAINT [I_DCO] PRIMARY KEY CLUSTERED ([CCODCO],[LINDCO]) ON [PRIMARY] END"
            Sql(Sqlt, "", False, True)
        End If
        If SqlServer = True Then
            ' On SQL Server the new columns are declared with DEFAULT 0. Each ALTER is passed
            ' through Arregla_Sql before it runs, while the SQL Server-only view and key
            ' statements are sent as written.
            Sqlt = "ALTER TABLE DHO ADD DT1DHO DECIMAL DEFAULT 0"
            Sqlt = Arregla_Sql(Sqlt)
            Sql(Sqlt, "", False, True)
            Sqlt = "ALTER TABLE DHO ADD DT2DHO DECIMAL DEFAULT 0"
            Sqlt = Arregla_Sql(Sqlt)
            Sql(Sqlt, "", False, True)
            Sqlt = "ALTER TABLE DHO ADD DT3DHO DECIMAL DEFAULT 0"
            Sqlt = Arregla_Sql(Sqlt)
            Sql(Sqlt, "", False, True)
        Else
            ' Adds the same three columns with no DEFAULT clause, so on this branch new rows get
            ' no value from a column default.
            Sqlt = "ALTER TABLE DHO ADD DT1DHO DECIMAL"
            Sqlt = Arregla_Sql(Sqlt)
            Sql(Sqlt, "", False, True)
            Sqlt = "ALTER TABLE DHO ADD DT2DHO DECIMAL"
            Sqlt = Arregla_Sql(Sqlt)
            Sql(Sqlt, "", False, True)
            Sqlt = "ALTER TABLE DHO ADD DT3DHO DECIMAL"
            Sqlt = Arregla_Sql(Sqlt)
            Sql(Sqlt, "", False, True)
        End If

        MiVersion = VersionTxt
        SqlT = "UPDATE VERSION SET VER = '" + VersionTxt + "'"
        Sql(SqlT, "", False, True)
        Abriendo.Text = "Nueva versión " + VersionTxt + " actualizada"
        System.Windows.Forms.Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Adds a single column, PREVDHO, to DHO, with DEFAULT 0 only when SqlServer is True.
    ''' </summary>
    Public Sub Version_505_506()
        Dim VersionNumero As Integer
        Dim VersionTxt As String
        Dim SqlT As String

        VersionNumero = Val(Mid(MiVersion, 3, 3)) + 1
        VersionTxt = Mid(MiVersion, 1, 2) + Format(VersionNumero, "000")
        SqlT = "UPDATE VERSION SET VER = 'X" + MiVersion + "'"
        Sql(SqlT, "", False, True)
        Depura("Actualizando versión " + MiVersion + " a " + VersionTxt + "(" + Glo_Catalogo + ")", False)
        Abriendo.Text = "(" + Glo_Catalogo + ") Actualizando versión " + MiVersion + " a " + VersionTxt + ". Espere..."
        Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()
        If Iniciando7 = True Then On Error Resume Next

        If SqlServer = True Then
            ' If PREVDHO already exists this ALTER fails. The step still completes only when
            ' Iniciando7 enabled error skipping.
            Sqlt = "ALTER TABLE DHO ADD PREVDHO DECIMAL DEFAULT 0"
            Sqlt = Arregla_Sql(Sqlt)
            Sql(Sqlt, "", False, True)
        Else
            Sqlt = "ALTER TABLE DHO ADD PREVDHO DECIMAL"
            Sqlt = Arregla_Sql(Sqlt)
            Sql(Sqlt, "", False, True)
        End If

        MiVersion = VersionTxt
        SqlT = "UPDATE VERSION SET VER = '" + VersionTxt + "'"
        Sql(SqlT, "", False, True)
        Abriendo.Text = "Nueva versión " + VersionTxt + " actualizada"
        System.Windows.Forms.Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Adds a three-character DO1 column and a one-character TI1 column to each of the eight header
    ''' tables, CRC through CFP. On SQL Server it then rebuilds the eight join views over those
    ''' headers and their detail tables.
    ''' </summary>
    Public Sub Version_504_505()
        Dim VersionNumero As Integer
        Dim VersionTxt As String
        Dim SqlT As String

        VersionNumero = Val(Mid(MiVersion, 3, 3)) + 1
        VersionTxt = Mid(MiVersion, 1, 2) + Format(VersionNumero, "000")
        SqlT = "UPDATE VERSION SET VER = 'X" + MiVersion + "'"
        Sql(SqlT, "", False, True)
        Depura("Actualizando versión " + MiVersion + " a " + VersionTxt + "(" + Glo_Catalogo + ")", False)
        Abriendo.Text = "(" + Glo_Catalogo + ") Actualizando versión " + MiVersion + " a " + VersionTxt + ". Espere..."
        Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()
        If Iniciando7 = True Then On Error Resume Next

        ' The first group adds DO1 to all eight header tables and the second group adds TI1. Each
        ' table name's suffix is repeated in the new column name, as in DO1CRC on Crc.
        Sqlt = "ALTER TABLE Crc ADD DO1CRC CHAR(3)"
        Sqlt = Arregla_Sql(Sqlt)
        Sql(Sqlt, "", False, True)
        Sqlt = "ALTER TABLE Cpc ADD DO1CPC CHAR(3)"
        Sqlt = Arregla_Sql(Sqlt)
        Sql(Sqlt, "", False, True)
        Sqlt = "ALTER TABLE Cac ADD DO1CAC CHAR(3)"
        Sqlt = Arregla_Sql(Sqlt)
        Sql(Sqlt, "", False, True)
        Sqlt = "ALTER TABLE Cfc ADD DO1CFC CHAR(3)"
        Sqlt = Arregla_Sql(Sqlt)
        Sql(Sqlt, "", False, True)
        Sqlt = "ALTER TABLE Crp ADD DO1CRP CHAR(3)"
        Sqlt = Arregla_Sql(Sqlt)
        Sql(Sqlt, "", False, True)
        Sqlt = "ALTER TABLE Cpp ADD DO1CPP CHAR(3)"
        Sqlt = Arregla_Sql(Sqlt)
        Sql(Sqlt, "", False, True)
        Sqlt = "ALTER TABLE Cap ADD DO1CAP CHAR(3)"
        Sqlt = Arregla_Sql(Sqlt)
        Sql(Sqlt, "", False, True)
        Sqlt = "ALTER TABLE Cfp ADD DO1CFP CHAR(3)"
        Sqlt = Arregla_Sql(Sqlt)
        Sql(Sqlt, "", False, True)

        ' These statements are independent, so under Iniciando7 a table that already has its TI1
        ' column fails only its own ALTER.
        Sqlt = "ALTER TABLE Crc ADD TI1CRC CHAR(1)"
        Sqlt = Arregla_Sql(Sqlt)
        Sql(Sqlt, "", False, True)
        Sqlt = "ALTER TABLE Cpc ADD TI1CPC CHAR(1)"
        Sqlt = Arregla_Sql(Sqlt)
        Sql(Sqlt, "", False, True)
        Sqlt = "ALTER TABLE Cac ADD TI1CAC CHAR(1)"
        Sqlt = Arregla_Sql(Sqlt)
        Sql(Sqlt, "", False, True)
        Sqlt = "ALTER TABLE Cfc ADD TI1CFC CHAR(1)"
        Sqlt = Arregla_Sql(Sqlt)
        Sql(Sqlt, "", False, True)
        Sqlt = "ALTER TABLE Crp ADD TI1CRP CHAR(1)"
        Sqlt = Arregla_Sql(Sqlt)
        Sql(Sqlt, "", False, True)
        Sqlt = "ALTER TABLE Cpp ADD TI1CPP CHAR(1)"
        Sqlt = Arregla_Sql(Sqlt)
        Sql(Sqlt, "", False, True)
        Sqlt = "ALTER TABLE Cap ADD TI1CAP CHAR(1)"
        Sqlt = Arregla_Sql(Sqlt)
        Sql(Sqlt, "", False, True)
        Sqlt = "ALTER TABLE Cfp ADD TI1CFP CHAR(1)"
        Sqlt = Arregla_Sql(Sqlt)
        Sql(Sqlt, "", False, True)

        ' Vistas cuentas contables
        If SqlServer = True Then
            Dim Viewname As String
            Dim Sqlt2 As String

            Viewname = "VI_CRC_DRC"
            ' Same drop-then-create sequence as in Version_507_508, with identical view
            ' definitions. A maintainer changing a join here should keep both copies in step.
            Sqlt = "IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" + Viewname + "' AND TYPE = 'V') DROP VIEW " + Viewname + " "
            Sql(Sqlt, "", False, True)
            Sqlt2 = "CREATE VIEW " + Viewname + " AS SELECT * FROM CRC INNER JOIN DRC ON CRC.DOCCRC = DRC.DOCDRC AND CRC.TIPCRC = DRC.TIPDRC AND CRC.NUMCRC = DRC.CDCDRC " _
            + ""
            Sql(Sqlt2, "", False, True)

            Viewname = "VI_CPC_DPC"
            Sqlt = "IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" + Viewname + "' AND TYPE = 'V') DROP VIEW " + Viewname + " "
            Sql(Sqlt, "", False, True)
            Sqlt2 = "CREATE VIEW " + Viewname + " AS SELECT * FROM CPC INNER JOIN DPC ON CPC.DOCCPC = DPC.DOCDPC AND CPC.TIPCPC = DPC.TIPDPC AND CPC.NUMCPC = DPC.CDCDPC " _
            + ""
            Sql(Sqlt2, "", False, True)

            Viewname = "VI_CAC_DAC"
            Sqlt = "IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" + Viewname + "' AND TYPE = 'V') DROP VIEW " + Viewname + " "
            Sql(Sqlt, "", False, True)
            Sqlt2 = "CREATE VIEW " + Viewname + " AS SELECT * FROM CAC INNER JOIN DAC ON CAC.DOCCAC = DAC.DOCDAC AND CAC.TIPCAC = DAC.TIPDAC AND CAC.NUMCAC = DAC.CDCDAC " _
            + ""
            Sql(Sqlt2, "", False, True)

            Viewname = "VI_CFC_DFC"
            Sqlt = "IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" + Viewname + "' AND TYPE = 'V') DROP VIEW " + Viewname + " "
            Sql(Sqlt, "", False, True)
            Sqlt2 = "CREATE VIEW " + Viewname + " AS SELECT * FROM CFC INNER JOIN DFC ON CFC.DOCCFC = DFC.DOCDFC AND CFC.TIPCFC = DFC.TIPDFC AND CFC.NUMCFC = DFC.CDCDFC " _
            + ""
            Sql(Sqlt2, "", False, True)

            Viewname = "VI_CRP_DRP"
            Sqlt = "IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" + Viewname + "' AND TYPE = 'V') DROP VIEW " + Viewname + " "
            Sql(Sqlt, "", False, True)
            Sqlt2 = "CREATE VIEW " + Viewname + " AS SELECT * FROM CRP INNER JOIN DRP ON CRP.DOCCRP = DRP.DOCDRP AND CRP.TIPCRP = DRP.TIPDRP AND CRP.NUMCRP = DRP.CDPDRP " _
                + ""
            Sql(Sqlt2, "", False, True)

            Viewname = "VI_CPP_DPP"
            Sqlt = "IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" + Viewname + "' AND TYPE = 'V') DROP VIEW " + Viewname + " "
            Sql(Sqlt, "", False, True)
            Sqlt2 = "CREATE VIEW " + Viewname + " AS SELECT * FROM CPP INNER JOIN DPP ON CPP.DOCCPP = DPP.DOCDPP AND CPP.TIPCPP = DPP.TIPDPP AND CPP.NUMCPP = DPP.CDPDPP " _
                + ""
            Sql(Sqlt2, "", False, True)

            Viewname = "VI_CAP_DAP"
            Sqlt = "IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" + Viewname + "' AND TYPE = 'V') DROP VIEW " + Viewname + " "
            Sql(Sqlt, "", False, True)
            Sqlt2 = "CREATE VIEW " + Viewname + " AS SELECT * FROM CAP INNER JOIN DAP ON CAP.DOCCAP = DAP.DOCDAP AND CAP.TIPCAP = DAP.TIPDAP AND CAP.NUMCAP = DAP.CDPDAP " _
                + ""
            Sql(Sqlt2, "", False, True)

            Viewname = "VI_CFP_DFP"
            Sqlt = "IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" + Viewname + "' AND TYPE = 'V') DROP VIEW " + Viewname + " "
            Sql(Sqlt, "", False, True)
            Sqlt2 = "CREATE VIEW " + Viewname + " AS SELECT * FROM CFP INNER JOIN DFP ON CFP.DOCCFP = DFP.DOCDFP AND CFP.TIPCFP = DFP.TIPDFP AND CFP.NUMCFP = DFP.CDPDFP " _
                + ""
            Sql(Sqlt2, "", False, True)
        End If

        ' Records the completed step. On engines other than SQL Server only the column additions
        ' above have been applied, yet the version still advances.
        MiVersion = VersionTxt
        SqlT = "UPDATE VERSION SET VER = '" + VersionTxt + "'"
        Sql(SqlT, "", False, True)
        Abriendo.Text = "Nueva versión " + VersionTxt + " actualizada"
        System.Windows.Forms.Application.DoEvents()
    End Sub
End Class
