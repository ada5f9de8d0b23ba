' Upgrades an existing database schema one version step at a time, each public method moving it
' from one numbered version to the next by adding or dropping columns, creating tables with unique
' indexes, or seeding PAR rows. Every step follows the same pattern: it derives the next version
' string from the shared MiVersion, stamps VERSION with an X-prefixed copy of the current version,
' shows progress on Abriendo, runs its statements through Sql, then stores the new version in both
' MiVersion and VERSION. Because each step reads MiVersion and leaves it advanced, calling the
' steps in ascending order chains them, and later steps rely on tables earlier ones create.
Imports System.Data.OleDb, Microsoft.Win32, System.Management, System.Globalization, System.Threading
Imports System.Data.SqlClient
Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Adds eighteen PAR parameter rows and fourteen CHAR(10) columns to FAM, then seeds the new
    ''' FAM columns from the existing VENFAM and COMFAM values.
    ''' </summary>
    Public Sub Version_36_37()
        'Añadir columnas
        Dim NumVer As Integer
        Dim NewVer As String
        ' The version string is read as a two-character prefix plus a three-digit number: for
        ' MiVersion "01036", Mid gives "036", Val makes 36 and NumVer becomes 37. A non-numeric
        ' middle makes Val return 0, so NumVer would be 1.
        NumVer = Val(Mid(MiVersion, 3, 3)) + 1
        ' Format pads to three digits, so the example yields "01" + "037" = "01037"; a number
        ' above 999 would print four digits and lengthen the string.
        NewVer = Mid(MiVersion, 1, 2) + Format(NumVer, "000")

        ' Written before any schema change so that, if the step stops partway, VERSION holds the
        ' X-prefixed old value instead of a plain version.
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & NewVer & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVer & ". Espere..."
        ' The wait cursor and DoEvents let the form repaint the status text before the statements
        ' below keep the UI thread busy.
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        ' Only when Iniciando7 is True is each failing statement skipped so the rest, including
        ' the final version write, still run, for example when re-adding a column that already
        ' exists. Otherwise no local handler is set, and an exception thrown back from Sql ends
        ' the method before the version is advanced.
        If Iniciando7 = True Then
            On Error Resume Next
        End If
        ' Each code joins a V or C side with CO, PP or ES and a SIN, COM or EXT suffix, giving 2 ×
        ' 3 × 3 = 18 rows, all inserted with a single space as VALPAR.
        Sql("INSERT INTO PAR (CODPAR,VALPAR,NOMPAR) VALUES ('VCO-SIN',' ','Cuenta Descuento Comercial Ventas Exentas IVA')", "", False, True)
        Sql("INSERT INTO PAR (CODPAR,VALPAR,NOMPAR) VALUES ('VCO-COM',' ','Cuenta Descuento Comercial Ventas Comunitarias')", "", False, True)
        Sql("INSERT INTO PAR (CODPAR,VALPAR,NOMPAR) VALUES ('VCO-EXT',' ','Cuenta Descuento Comercial Ventas Extracomunitarias')", "", False, True)
        Sql("INSERT INTO PAR (CODPAR,VALPAR,NOMPAR) VALUES ('VPP-SIN',' ','Cuenta Descuento Pronto pago Ventas Exentas IVA')", "", False, True)
        Sql("INSERT INTO PAR (CODPAR,VALPAR,NOMPAR) VALUES ('VPP-COM',' ','Cuenta Descuento Pronto pago Ventas Comunitarias')", "", False, True)
        Sql("INSERT INTO PAR (CODPAR,VALPAR,NOMPAR) VALUES ('VPP-EXT',' ','Cuenta Descuento Pronto pago Ventas Extracomunitarias')", "", False, True)
        Sql("INSERT INTO PAR (CODPAR,VALPAR,NOMPAR) VALUES ('VES-SIN',' ','Cuenta Descuento Especial Ventas Exentas IVA')", "", False, True)
        Sql("INSERT INTO PAR (CODPAR,VALPAR,NOMPAR) VALUES ('VES-COM',' ','Cuenta Descuento Especial Ventas Comunitarias')", "", False, True)
        Sql("INSERT INTO PAR (CODPAR,VALPAR,NOMPAR) VALUES ('VES-EXT',' ','Cuenta Descuento Especial Ventas Extracomunitarias')", "", False, True)
        Sql("INSERT INTO PAR (CODPAR,VALPAR,NOMPAR) VALUES ('CCO-SIN',' ','Cuenta Descuento Comercial Compras Exentas IVA')", "", False, True)
        Sql("INSERT INTO PAR (CODPAR,VALPAR,NOMPAR) VALUES ('CCO-COM',' ','Cuenta Descuento Comercial Compras Comunitarias')", "", False, True)
        Sql("INSERT INTO PAR (CODPAR,VALPAR,NOMPAR) VALUES ('CCO-EXT',' ','Cuenta Descuento Comercial Compras Extracomunitarias')", "", False, True)
        Sql("INSERT INTO PAR (CODPAR,VALPAR,NOMPAR) VALUES ('CPP-SIN',' ','Cuenta Descuento Pronto pago Compras Exentas IVA')", "", False, True)
        Sql("INSERT INTO PAR (CODPAR,VALPAR,NOMPAR) VALUES ('CPP-COM',' ','Cuenta Descuento Pronto pago Compras Comunitarias')", "", False, True)
        Sql("INSERT INTO PAR (CODPAR,VALPAR,NOMPAR) VALUES ('CPP-EXT',' ','Cuenta Descuento Pronto pago Compras Extracomunitarias')", "", False, True)
        Sql("INSERT INTO PAR (CODPAR,VALPAR,NOMPAR) VALUES ('CES-SIN',' ','Cuenta Descuento Especial Compras Exentas IVA')", "", False, True)
        Sql("INSERT INTO PAR (CODPAR,VALPAR,NOMPAR) VALUES ('CES-COM',' ','Cuenta Descuento Especial Compras Comunitarias')", "", False, True)
        Sql("INSERT INTO PAR (CODPAR,VALPAR,NOMPAR) VALUES ('CES-EXT',' ','Cuenta Descuento Especial Compras Extracomunitarias')", "", False, True)
        ' All fourteen columns must exist before the two UPDATE statements below fill them.
        Sql(Arregla_Sql("ALTER TABLE FAM ADD VE1FAM CHAR(10)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE FAM ADD VE2FAM CHAR(10)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE FAM ADD VE3FAM CHAR(10)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE FAM ADD CO1FAM CHAR(10)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE FAM ADD CO2FAM CHAR(10)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE FAM ADD CO3FAM CHAR(10)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE FAM ADD DEVFAM CHAR(10)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE FAM ADD DV1FAM CHAR(10)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE FAM ADD DV2FAM CHAR(10)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE FAM ADD DV3FAM CHAR(10)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE FAM ADD DECFAM CHAR(10)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE FAM ADD DC1FAM CHAR(10)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE FAM ADD DC2FAM CHAR(10)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE FAM ADD DC3FAM CHAR(10)"), "", False, True)
        ' With no WHERE clause, every FAM row gets VENFAM copied into its seven VE, DEV and DV
        ' columns.
        Sql("UPDATE FAM SET VE1FAM = VENFAM, VE2FAM = VENFAM, VE3FAM = VENFAM, DEVFAM = VENFAM, DV1FAM = VENFAM, DV2FAM = VENFAM, DV3FAM = VENFAM", "", False, True)
        ' Likewise copies COMFAM into the seven CO, DEC and DC columns, so each new column starts
        ' with the row's existing account.
        Sql("UPDATE FAM SET CO1FAM = COMFAM, CO2FAM = COMFAM, CO3FAM = COMFAM, DECFAM = COMFAM, DC1FAM = COMFAM, DC2FAM = COMFAM, DC3FAM = COMFAM", "", False, True)
        'NO PASAR A VERSION 220!!!
        MiVersion = NewVer
        ' MiVersion is advanced just before this so a following step computes its own target from
        ' the new value; this write replaces the X marker.
        Sql("UPDATE VERSION SET VER = '" & NewVer & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & NewVer & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Adds one-character VALCLI and VALPRO columns to CLI and PRO.
    ''' </summary>
    Public Sub Version_35_36()
        'Añadir columnas
        Dim NumVer As Integer
        Dim NewVer As String
        NumVer = Val(Mid(MiVersion, 3, 3)) + 1
        NewVer = Mid(MiVersion, 1, 2) + Format(NumVer, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & NewVer & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 = True Then
            On Error Resume Next
        End If
        Sql(Arregla_Sql("ALTER TABLE CLI ADD VALCLI CHAR(1)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE PRO ADD VALPRO CHAR(1)"), "", False, True)
        'NO PASAR A VERSION 220!!!
        MiVersion = NewVer
        Sql("UPDATE VERSION SET VER = '" & NewVer & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & NewVer & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Adds DECIMAL columns PV1OTR to PV4OTR, drops HOROTR from OTR, and adds TARDPA to DPA and
    ''' OPECPA to CPA; all three tables are created by Version_33_34, so that step must already have
    ''' run.
    ''' </summary>
    Public Sub Version_34_35()
        'Añadir columnas
        Dim NumVer As Integer
        Dim NewVer As String
        NumVer = Val(Mid(MiVersion, 3, 3)) + 1
        NewVer = Mid(MiVersion, 1, 2) + Format(NumVer, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & NewVer & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 = True Then
            On Error Resume Next
        End If
        Sql(Arregla_Sql("ALTER TABLE OTR ADD PV1OTR DECIMAL"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE OTR ADD PV2OTR DECIMAL"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE OTR ADD PV3OTR DECIMAL"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE OTR ADD PV4OTR DECIMAL"), "", False, True)
        ' Sent without Arregla_Sql, unlike the ADD statements; dropping HOROTR discards any values
        ' it held.
        Sql("ALTER TABLE OTR DROP COLUMN HOROTR ", "", False, True)
        Sql(Arregla_Sql("ALTER TABLE DPA ADD TARDPA CHAR(1)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE CPA ADD OPECPA DECIMAL"), "", False, True)
        'NO PASAR A VERSION 220!!!
        MiVersion = NewVer
        Sql("UPDATE VERSION SET VER = '" & NewVer & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & NewVer & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Adds three columns to OPE and seven to DIE, then creates the OTR, CPA, DPA, CONCAP and
    ''' CONPAR tables, each immediately followed by its unique index.
    ''' </summary>
    Public Sub Version_33_34()
        'Añadir columnas
        Dim NumVer As Integer
        Dim NewVer As String
        NumVer = Val(Mid(MiVersion, 3, 3)) + 1
        NewVer = Mid(MiVersion, 1, 2) + Format(NumVer, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & NewVer & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 = True Then
            On Error Resume Next
        End If
        Sql(Arregla_Sql("ALTER TABLE OPE ADD ESTOPE CHAR(1)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE OPE ADD CONOPE CHAR(35)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE OPE ADD FFCOPE DATE"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE DIE ADD TXTDIE MEMO"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE DIE ADD IMPDIE DECIMAL"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE DIE ADD JEFDIE CHAR(35)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE DIE ADD FPRDIE DATE"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE DIE ADD INIDIE DATE"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE DIE ADD FINDIE DATE"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE DIE ADD ESTDIE CHAR(1)"), "", False, True)
        ' OTR is created here with HOROTR; Version_34_35 later drops that column and adds PV1OTR
        ' to PV4OTR.
        Sql(Arregla_Sql("CREATE TABLE OTR ( OPEOTR DECIMAL, " &
                                           " CAPOTR CHAR(15), " &
                                           " PAROTR CHAR(15), " &
                                           " HOROTR DECIMAL, " &
                                           " UNIOTR DECIMAL " &
                                           ")  "), "", False, True)
        ' The index must come after its table; it allows only one row per OPEOTR, CAPOTR and
        ' PAROTR combination, so an insert repeating that triple fails.
        Sql("CREATE UNIQUE INDEX [I_OTR] ON [OTR]([OPEOTR],[CAPOTR],[PAROTR])", "", False, True)
        Sql(Arregla_Sql("CREATE TABLE CPA ( DOCCPA CHAR(3), " &
                                           " TIPCPA CHAR(1), " &
                                           " NUMCPA DECIMAL, " &
                                           " CLICPA DECIMAL, " &
                                           " DIECPA DECIMAL, " &
                                           " OBSCPA MEMO, " &
                                           " EMPCPA CHAR(10), " &
                                           " FECCPA DATE " &
                                           ")  "), "", False, True)
        ' DPA's index below uses the matching DOC, TIP and NUM fields plus LINDPA, so DPA accepts
        ' several rows for a combination that CPA accepts only once.
        Sql("CREATE UNIQUE INDEX [I_CPA] ON [CPA]([DOCCPA],[TIPCPA],[NUMCPA])", "", False, True)
        Sql(Arregla_Sql("CREATE TABLE DPA ( DOCDPA CHAR(3), " &
                                           " TIPDPA CHAR(1), " &
                                           " NUMDPA DECIMAL, " &
                                           " LINDPA DECIMAL, " &
                                           " OPEDPA DECIMAL, " &
                                           " HORDPA DECIMAL, " &
                                           " CANDPA DECIMAL, " &
                                           " CAPDPA CHAR(15), " &
                                           " PARDPA CHAR(15), " &
                                           " TXTDPA MEMO, " &
                                           " PHODPA DECIMAL, " &
                                           " PCADPA DECIMAL " &
                                           ")  "), "", False, True)
        Sql("CREATE UNIQUE INDEX [I_DPA] ON [DPA]([DOCDPA],[TIPDPA],[NUMDPA],[LINDPA])", "", False, True)
        Sql(Arregla_Sql("CREATE TABLE CONCAP ( CODCONCAP CHAR(15),  DESCONCAP CHAR(65) )  "), "", False, True)
        Sql("CREATE UNIQUE INDEX [I_CONCAP] ON [CONCAP]([CODCONCAP])", "", False, True)
        Sql(Arregla_Sql("CREATE TABLE CONPAR ( CAPCONPAR CHAR(15), " &
                                            " CODCONPAR CHAR(15), " &
                                            " DESCONPAR CHAR(65) " &
                                            ")  "), "", False, True)
        Sql("CREATE UNIQUE INDEX [I_CONPAR] ON [CONPAR]([CAPCONPAR],[CODCONPAR])", "", False, True)
        'NO PASAR A VERSION 220!!!
        MiVersion = NewVer
        Sql("UPDATE VERSION SET VER = '" & NewVer & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & NewVer & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Creates the CFGSQL table with a unique index on CODCFGSQL.
    ''' </summary>
    Public Sub Version_32_33()
        'Añadir columnas
        Dim NumVer As Integer
        Dim NewVer As String
        Dim SQuery As String
        NumVer = Val(Mid(MiVersion, 3, 3)) + 1
        NewVer = Mid(MiVersion, 1, 2) + Format(NumVer, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & NewVer & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 = True Then
            On Error Resume Next
        End If
        SQuery = "CREATE TABLE CFGSQL ( CODCFGSQL CHAR(35), " &
                                           " DESCFGSQL MEMO, " &
                                           " INSCFGSQL MEMO " &
                                           ")  "
        ' The type mapping is applied inline here rather than through Arregla_Sql: when SqlServer
        ' is True, MEMO is replaced with NTEXT, so DESCFGSQL and INSCFGSQL are created as NTEXT
        ' columns.
        If SqlServer = True Then
            SQuery = Replace(SQuery, " DATE", " SMALLDATETIME")
            SQuery = Replace(SQuery, " MEMO", " NTEXT")
        End If
        Sql(SQuery, "", False, True)
        Sql("CREATE UNIQUE INDEX [I_CFGSQL] ON [CFGSQL]([CODCFGSQL])", "", False, True)
        'NO PASAR A VERSION 220!!!
        MiVersion = NewVer
        Sql("UPDATE VERSION SET VER = '" & NewVer & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & NewVer & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Recreates the REPCO1 and REPPA1 columns of CO1 and PA1 as DECIMAL.
    ''' </summary>
    Public Sub Version_31_32()
        'Añadir columnas
        Dim NumVer As Integer
        Dim NewVer As String
        Dim SQuery As String
        NumVer = Val(Mid(MiVersion, 3, 3)) + 1
        NewVer = Mid(MiVersion, 1, 2) + Format(NumVer, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & NewVer & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 = True Then
            On Error Resume Next
        End If
        ' Dropping first lets the ADD below succeed where the column already exists, discarding
        ' its former values; where the column is absent the DROP fails, which is skipped only
        ' under Iniciando7.
        Sql("ALTER TABLE CO1 DROP COLUMN REPCO1 ", "", False, True)
        Sql("ALTER TABLE PA1 DROP COLUMN REPPA1 ", "", False, True)
        ' Built as a string and adapted inline for SqlServer rather than passed through
        ' Arregla_Sql before being run.
        SQuery = "ALTER TABLE CO1 ADD REPCO1 DECIMAL"
        If SqlServer = True Then
            SQuery = Replace(SQuery, " DATE", " SMALLDATETIME")
        End If
        Sql(SQuery, "", False, True)
        SQuery = "ALTER TABLE PA1 ADD REPPA1 DECIMAL"
        If SqlServer = True Then
            SQuery = Replace(SQuery, " DATE", " SMALLDATETIME")
        End If
        Sql(SQuery, "", False, True)
        'NO PASAR A VERSION 220!!!
        MiVersion = NewVer
        Sql("UPDATE VERSION SET VER = '" & NewVer & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & NewVer & " actualizada"
        Application.DoEvents()
    End Sub

End Class
