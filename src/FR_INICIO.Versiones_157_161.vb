' Upgrades the database schema one step at a time, with one method for each version pair from 157
' to 161. Each method reads the shared MiVersion and derives the next number. It writes the
' current version into VERSION with an X prefix, shows progress on Abriendo, and runs its table,
' column and parameter statements through Sql. It then stores the new version in both MiVersion
' and VERSION. The steps depend on each other: TAR and CLI.TDTPRO are created in the 158 to 159
' step and dropped in later ones, so those drops only succeed when the methods run in ascending
' order.
Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

    Sub Version_160_161()
        Dim MiVersionNueva As String
        Dim Numvers As Integer

        ' Characters 3 to 5 of MiVersion are read as the number and the first two characters are
        ' kept as the prefix. For example, "AB157" gives Val("157") = 157, plus 1 is 158,
        ' formatted "000" as "158", so the new version is "AB158". The zero padding keeps the
        ' field at three digits, so "AB099" becomes "AB100".
        Numvers = CInt(Val(Mid(MiVersion, 3, 3)) + 1)
        MiVersionNueva = Mid(MiVersion, 1, 2) + Format(Numvers, "000")

        'Cerramos versión que vamos a modificar 
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        ' The X-prefixed value written just above stays in VERSION until the final update at the
        ' end of the method runs. A step that stops midway therefore leaves VERSION holding
        ' neither the old nor the new version.
        Depura("Actualizando versión " & MiVersion & " a " & MiVersionNueva & "(" & Glo_Catalogo & ")", False)


        ' Label text and wait cursor are set first, and DoEvents lets the form repaint them before
        ' the run of database statements keeps the UI thread busy.
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiVersionNueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        Dim Sql1 As String

        ' Once executed, On Error Resume Next stays in force for the rest of the procedure. With
        ' Iniciando7 set, every failing statement below is skipped, such as dropping a table that
        ' is already gone. Without it, the first error leaves the method and VERSION keeps the
        ' X-marked value.
        If Iniciando7 Then
            On Error Resume Next
        End If
        ' TAR, created by Version_158_159, is dropped here and CTAR is created with the same
        ' column layout plus IEPCTAR.
        Sql1 = Arregla_Sql("DROP TABLE TAR")
        Sql(Sql1, "", False, True)
        Sql1 = Arregla_Sql("CREATE TABLE CTAR ( CODCTAR CHAR(4),  DESCTAR CHAR(35), TEPCTAR CHAR(1),  IEPCTAR CHAR(1),  ABOCTAR DECIMAL, MONCTAR INT, INCCTAR CHAR(35))")
        Sql(Sql1, "", False, True)
        ' Index statements go straight to Sql without passing through Arregla_Sql. The unique
        ' index makes CODCTAR a key, so a second row with the same code is rejected.
        Sql("CREATE UNIQUE INDEX [I_CTAR] ON [CTAR]([CODCTAR])", "", False, True)


        ' ADECLI is added to CLI after the CTAR work; it does not depend on those statements.
        Sql1 = Arregla_Sql("ALTER TABLE CLI ADD ADECLI CHAR(1)")
        Sql(Sql1, "", False, True)


        ' MiVersion is advanced in memory before VERSION is written, so the next step method
        ' computes from the new value even if this final update fails while Resume Next is active.
        MiVersion = MiVersionNueva
        Sql("UPDATE VERSION SET VER = '" & MiVersionNueva & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & MiVersionNueva & " actualizada"

        Application.DoEvents()

    End Sub

    Sub Version_159_160()
        Dim MiVersionNueva As String
        Dim Numvers As Integer

        ' Same derivation as in the other steps, so a MiVersion ending in 159 yields the same
        ' prefix with 160.
        Numvers = CInt(Val(Mid(MiVersion, 3, 3)) + 1)
        MiVersionNueva = Mid(MiVersion, 1, 2) + Format(Numvers, "000")

        'Cerramos versión que vamos a modificar 
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiVersionNueva & "(" & Glo_Catalogo & ")", False)


        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiVersionNueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        Dim Sql1 As String
        If Iniciando7 Then
            On Error Resume Next
        End If
        ' Removes the TDTPRO column that Version_158_159 added to CLI; without that earlier step
        ' the drop fails, or is skipped under Resume Next.
        Sql1 = Arregla_Sql("ALTER TABLE CLI DROP COLUMN TDTPRO")
        Sql(Sql1, "", False, True)

        Sql1 = Arregla_Sql("ALTER TABLE CLI ADD TAPCLI CHAR(4)")
        Sql(Sql1, "", False, True)
        Sql1 = Arregla_Sql("ALTER TABLE CLI ADD AGDCLI CHAR(1)")
        Sql(Sql1, "", False, True)
        Sql1 = Arregla_Sql("ALTER TABLE CLI ADD TR1CLI DECIMAL")
        Sql(Sql1, "", False, True)
        Sql1 = Arregla_Sql("ALTER TABLE CLI ADD TR2CLI DECIMAL")
        Sql(Sql1, "", False, True)
        Sql1 = Arregla_Sql("ALTER TABLE CLI ADD TR3CLI DECIMAL")
        Sql(Sql1, "", False, True)
        Sql1 = Arregla_Sql("ALTER TABLE CLI ADD RA3CLI DECIMAL")
        Sql(Sql1, "", False, True)

        ' PRO receives the same TR1, TR2, TR3 and RA3 decimal columns that CLI just received,
        ' using the PRO suffix.
        Sql1 = Arregla_Sql("ALTER TABLE PRO ADD TR1PRO DECIMAL")
        Sql(Sql1, "", False, True)
        Sql1 = Arregla_Sql("ALTER TABLE PRO ADD TR2PRO DECIMAL")
        Sql(Sql1, "", False, True)
        Sql1 = Arregla_Sql("ALTER TABLE PRO ADD TR3PRO DECIMAL")
        Sql(Sql1, "", False, True)
        Sql1 = Arregla_Sql("ALTER TABLE PRO ADD RA3PRO DECIMAL")
        Sql(Sql1, "", False, True)

        Sql1 = Arregla_Sql("ALTER TABLE PRO ADD DEPPRO INT")
        Sql(Sql1, "", False, True)
        Sql1 = Arregla_Sql("ALTER TABLE PRO ADD DETPRO INT")
        Sql(Sql1, "", False, True)

        Sql1 = Arregla_Sql("ALTER TABLE CLI ADD FP1CLI INT")
        Sql(Sql1, "", False, True)
        Sql1 = Arregla_Sql("ALTER TABLE CLI ADD AG3CLI INT")
        Sql(Sql1, "", False, True)
        Sql1 = Arregla_Sql("ALTER TABLE CLI ADD AG4CLI INT")
        Sql(Sql1, "", False, True)
        Sql1 = Arregla_Sql("ALTER TABLE CLI ADD AG5CLI INT")
        Sql(Sql1, "", False, True)
        Sql1 = Arregla_Sql("ALTER TABLE CLI ADD AG6CLI INT")
        Sql(Sql1, "", False, True)

        Sql1 = Arregla_Sql("ALTER TABLE TC1 ADD DFPTC1 INT")
        Sql(Sql1, "", False, True)
        Sql1 = Arregla_Sql("ALTER TABLE TC1 ADD HFPTC1 INT")
        Sql(Sql1, "", False, True)
        Sql1 = Arregla_Sql("ALTER TABLE TC1 ADD T01TC1 CHAR(1)")
        Sql(Sql1, "", False, True)

        Sql1 = Arregla_Sql("ALTER TABLE CRC ADD FETCRC CHAR(65)")
        Sql(Sql1, "", False, True)

        Sql1 = Arregla_Sql("ALTER TABLE CFC ADD TOOCRC DECIMAL")
        Sql(Sql1, "", False, True)

        Sql1 = Arregla_Sql("ALTER TABLE CFC ADD FEOCRC DATE")
        Sql(Sql1, "", False, True)


        Sql1 = Arregla_Sql("ALTER TABLE CFC ADD NUOCRC INT")
        Sql(Sql1, "", False, True)


        Sql1 = Arregla_Sql("ALTER TABLE DIE ADD AGEDIE INT")
        Sql(Sql1, "", False, True)
        Sql1 = Arregla_Sql("ALTER TABLE DIE ADD FPADIE INT")
        Sql(Sql1, "", False, True)


        ' Each of the two new tables gets a unique index right after it is created, so the index
        ' statement needs the CREATE TABLE to have succeeded. DTAP is keyed on CODDTAP plus
        ' ARTDTAP.
        Sql1 = Arregla_Sql("CREATE TABLE DTAP ( CODDTAP CHAR(4),  ARTDTAP CHAR(15),  PRODTAP DECIMAL, PREDTAP DECIMAL) ")
        Sql(Sql1, "", False, True)
        Sql("CREATE UNIQUE INDEX [I_DTAP] ON [DTAP]([CODDTAP],[ARTDTAP])", "", False, True)

        ' AGC rows are unique on AGEAGC, DOCAGC, TIPAGC and NUMAGC together, so a repeated
        ' combination of those four values is rejected.
        Sql1 = Arregla_Sql("CREATE TABLE AGC ( AGEAGC INT,  DOCAGC CHAR(3),  TIPAGC CHAR(1),  NUMAGC INT,  LIQAGC CHAR(1),  ICOAGC DECIMAL,  PORAGC DECIMAL,  BAIAGC DECIMAL) ")
        Sql(Sql1, "", False, True)
        Sql("CREATE UNIQUE INDEX [I_AGC] ON [AGC]([AGEAGC],[DOCAGC],[TIPAGC],[NUMAGC])", "", False, True)

        ' The version is recorded only after all statements above have run or been skipped.
        MiVersion = MiVersionNueva
        Sql("UPDATE VERSION SET VER = '" & MiVersionNueva & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & MiVersionNueva & " actualizada"

        Application.DoEvents()

    End Sub
    Sub Version_158_159()
        Dim MiVersionNueva As String
        Dim Numvers As Integer

        Numvers = CInt(Val(Mid(MiVersion, 3, 3)) + 1)
        MiVersionNueva = Mid(MiVersion, 1, 2) + Format(Numvers, "000")

        'Cerramos versión que vamos a modificar 
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiVersionNueva & "(" & Glo_Catalogo & ")", False)


        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiVersionNueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        Dim Sql1 As String
        If Iniciando7 Then
            On Error Resume Next
        End If
        ' TDTPRO is added to CLI here and dropped again by Version_159_160.
        Sql1 = Arregla_Sql("ALTER TABLE CLI ADD TDTPRO CHAR(4)")
        Sql(Sql1, "", False, True)

        ' TAR exists only between this step and Version_160_161, which drops it and creates CTAR.
        Sql1 = Arregla_Sql("CREATE TABLE TAR ( CODTAR CHAR(4),  DESTAR CHAR(35), TEPTAR CHAR(1),  ABOTAR DECIMAL, MONTAR INT, INCTAR CHAR(35))")
        Sql(Sql1, "", False, True)
        Sql("CREATE UNIQUE INDEX [I_TAR] ON [TAR]([CODTAR])", "", False, True)
        ' DTAR lines hang off a TAR code. The unique index pairs CODDTAR with LINDTAR, so each
        ' code can hold a given line number only once.
        Sql1 = Arregla_Sql("CREATE TABLE DTAR ( CODDTAR CHAR(4),  LINDTAR INT,  REDDTAR DECIMAL,  VPUDTAR DECIMAL,  FAIDTAR INT,  FAFDTAR INT,  DESDTAR CHAR(35), TI1DTAR DECIMAL, TS1DTAR DECIMAL, PO1DTAR DECIMAL, TI2DTAR DECIMAL, TS2DTAR DECIMAL, PO2DTAR DECIMAL, TI3DTAR DECIMAL, TS3DTAR DECIMAL, PO3DTAR DECIMAL) ")
        Sql(Sql1, "", False, True)
        Sql("CREATE UNIQUE INDEX [I_DTAR] ON [DTAR]([CODDTAR],[LINDTAR])", "", False, True)

        ' CPK is unique on ARTCPK and TIPCPK, and DPK adds LINDPK to that same pair, so numbered
        ' DPK lines belong to one CPK key.
        Sql1 = Arregla_Sql("CREATE TABLE CPK ( ARTCPK CHAR(15),  TIPCPK CHAR(3)) ")
        Sql(Sql1, "", False, True)
        Sql("CREATE UNIQUE INDEX [I_CPK] ON [CPK]([ARTCPK],[TIPCPK])", "", False, True)
        Sql1 = Arregla_Sql("CREATE TABLE DPK ( ARTDPK CHAR(15),  TIPDPK CHAR(3),  LINDPK INT,  CAJDPK INT,  CANDPK DECIMAL,  REFDPK CHAR(35),  DIXDPK DECIMAL,  DIYDPK DECIMAL,  DIZDPK DECIMAL,  MT3DPK DECIMAL,  PENDPK DECIMAL,  PEBDPK DECIMAL) ")
        Sql(Sql1, "", False, True)
        Sql("CREATE UNIQUE INDEX [I_DPK] ON [DPK]([ARTDPK],[TIPDPK],[LINDPK])", "", False, True)


        ' Four FAM columns are removed one statement at a time, so a failure on one column does
        ' not stop the others when Resume Next is active.
        Sql1 = Arregla_Sql("ALTER TABLE FAM DROP COLUMN GRUFAM")
        Sql(Sql1, "", False, True)
        Sql1 = Arregla_Sql("ALTER TABLE FAM DROP COLUMN NGRFAM")
        Sql(Sql1, "", False, True)
        Sql1 = Arregla_Sql("ALTER TABLE FAM DROP COLUMN SUBFAM")
        Sql(Sql1, "", False, True)
        Sql1 = Arregla_Sql("ALTER TABLE FAM DROP COLUMN NSUFAM")
        Sql(Sql1, "", False, True)

        MiVersion = MiVersionNueva
        Sql("UPDATE VERSION SET VER = '" & MiVersionNueva & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & MiVersionNueva & " actualizada"

        Application.DoEvents()

    End Sub
    Sub Version_157_158()
        Dim MiVersionNueva As String
        Dim Numvers As Integer

        Numvers = CInt(Val(Mid(MiVersion, 3, 3)) + 1)
        MiVersionNueva = Mid(MiVersion, 1, 2) + Format(Numvers, "000")

        'Cerramos versión que vamos a modificar 
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiVersionNueva & "(" & Glo_Catalogo & ")", False)


        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiVersionNueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        Dim Sql1 As String
        If Iniciando7 Then
            On Error Resume Next
        End If

        ' Inserts parameter X09 for XTODOS. The two updates then overwrite NOMPAR and VALPAR for
        ' X02, and VALPAR for X01, whatever they held before, so rerunning the updates leaves the
        ' same values.
        Sql("INSERT INTO PAR (CODPAR,USUPAR,VALPAR,NOMPAR) VALUES ('X09','XTODOS','4751010001','Cuenta Retenciones Alquileres')", "", False, True)

        Sql("UPDATE PAR SET NOMPAR = 'Cuenta Retenciones IRPF', VALPAR = '4751000001' WHERE CODPAR = 'X02'", "", False, True)
        Sql("UPDATE PAR SET VALPAR = '4730000001' WHERE CODPAR = 'X01'", "", False, True)


        ' TIRPRO is a single-character column added to PRO.
        Sql1 = Arregla_Sql("ALTER TABLE PRO ADD TIRPRO CHAR(1)")
        Sql(Sql1, "", False, True)

        ' The three new DDCTC columns are added before the twenty columns O01 to O20 are dropped,
        ' so the table never loses the old columns without having the new ones.
        Sql1 = Arregla_Sql("ALTER TABLE DDCTC ADD SERODDCTC CHAR(3)")
        Sql(Sql1, "", False, True)
        Sql1 = Arregla_Sql("ALTER TABLE DDCTC ADD NUMODDCTC INT")
        Sql(Sql1, "", False, True)
        Sql1 = Arregla_Sql("ALTER TABLE DDCTC ADD LINODDCTC INT")
        Sql(Sql1, "", False, True)

        Sql1 = Arregla_Sql("ALTER TABLE DDCTC DROP COLUMN O01DDCTC")
        Sql(Sql1, "", False, True)
        Sql1 = Arregla_Sql("ALTER TABLE DDCTC DROP COLUMN O02DDCTC")
        Sql(Sql1, "", False, True)
        Sql1 = Arregla_Sql("ALTER TABLE DDCTC DROP COLUMN O03DDCTC")
        Sql(Sql1, "", False, True)
        Sql1 = Arregla_Sql("ALTER TABLE DDCTC DROP COLUMN O04DDCTC")
        Sql(Sql1, "", False, True)
        Sql1 = Arregla_Sql("ALTER TABLE DDCTC DROP COLUMN O05DDCTC")
        Sql(Sql1, "", False, True)
        Sql1 = Arregla_Sql("ALTER TABLE DDCTC DROP COLUMN O06DDCTC")
        Sql(Sql1, "", False, True)
        Sql1 = Arregla_Sql("ALTER TABLE DDCTC DROP COLUMN O07DDCTC")
        Sql(Sql1, "", False, True)
        Sql1 = Arregla_Sql("ALTER TABLE DDCTC DROP COLUMN O08DDCTC")
        Sql(Sql1, "", False, True)
        Sql1 = Arregla_Sql("ALTER TABLE DDCTC DROP COLUMN O09DDCTC")
        Sql(Sql1, "", False, True)
        Sql1 = Arregla_Sql("ALTER TABLE DDCTC DROP COLUMN O10DDCTC")
        Sql(Sql1, "", False, True)
        Sql1 = Arregla_Sql("ALTER TABLE DDCTC DROP COLUMN O11DDCTC")
        Sql(Sql1, "", False, True)
        Sql1 = Arregla_Sql("ALTER TABLE DDCTC DROP COLUMN O12DDCTC")
        Sql(Sql1, "", False, True)
        Sql1 = Arregla_Sql("ALTER TABLE DDCTC DROP COLUMN O13DDCTC")
        Sql(Sql1, "", False, True)
        Sql1 = Arregla_Sql("ALTER TABLE DDCTC DROP COLUMN O14DDCTC")
        Sql(Sql1, "", False, True)
        Sql1 = Arregla_Sql("ALTER TABLE DDCTC DROP COLUMN O15DDCTC")
        Sql(Sql1, "", False, True)
        Sql1 = Arregla_Sql("ALTER TABLE DDCTC DROP COLUMN O16DDCTC")
        Sql(Sql1, "", False, True)
        Sql1 = Arregla_Sql("ALTER TABLE DDCTC DROP COLUMN O17DDCTC")
        Sql(Sql1, "", False, True)
        Sql1 = Arregla_Sql("ALTER TABLE DDCTC DROP COLUMN O18DDCTC")
        Sql(Sql1, "", False, True)
        Sql1 = Arregla_Sql("ALTER TABLE DDCTC DROP COLUMN O19DDCTC")
        Sql(Sql1, "", False, True)
        Sql1 = Arregla_Sql("ALTER TABLE DDCTC DROP COLUMN O20DDCTC")
        Sql(Sql1, "", False, True)


        ' Advances MiVersion and VERSION together; the next step method reads this value to
        ' compute its own target version.
        MiVersion = MiVersionNueva
        Sql("UPDATE VERSION SET VER = '" & MiVersionNueva & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & MiVersionNueva & " actualizada"

        Application.DoEvents()

    End Sub

End Class
