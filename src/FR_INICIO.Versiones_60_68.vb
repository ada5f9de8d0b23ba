' Upgrades the database from version 60 to 68 one step at a time, each method moving the stored
' version forward by one. Every step has the same shape: it derives the next version from
' MiVersion and writes an X-prefixed copy of the current version into VERSION. It then shows
' progress on the Abriendo label, runs its statements through Sql (mostly after Arregla_Sql), and
' finally stores the new value in both MiVersion and VERSION. Because each step reads the
' MiVersion left by the previous one, the steps must run in ascending order. Later steps rebuild
' what earlier ones made: on SQL Server, Version_66_67 drops and recreates ETX and DCP, and
' Version_67_68 then restores the ETX columns.
Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

    Public Sub Version_67_68()
        Dim Mivalor As String
        ' Characters 3 to 5 of MiVersion are the step number and the first two are kept. For
        ' example, "01067" gives Val("067") = 67, CVer = 68 and Mivalor = "01068". The result
        ' comes from MiVersion, not from the method name, so running a step at the wrong version
        ' still only bumps the number by one.
        Dim CVer As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        Mivalor = Mid(MiVersion, 1, 2) & Format(CVer, "000")
        ' VER holds the X-prefixed current version while the step runs and is replaced by Mivalor
        ' only at the end, so a step that stops midway leaves the marked value in the table.
        Dim STEMP As String = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Dim Cadena As String
        Sql(STEMP, "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & Mivalor & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Mivalor & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        ' Lets the form repaint the label and cursor before the schema statements block the
        ' thread.
        Application.DoEvents()

        ' When Iniciando7 is True, a runtime error in the rest of the procedure moves on to the
        ' next statement. A failing ALTER, for example on a column that already exists, then does
        ' not abort the step or skip the final version update.
        If Iniciando7 = True Then
            On Error Resume Next
        End If

        ' Version_66_67 recreates ETX on SQL Server without TXTETX, which Version_63_64 had added.
        ' TXTETX is therefore put back only on that back end, where the rebuild dropped it.
        If SqlServer = True Then
            Cadena = "ALTER TABLE ETX ADD TXTETX CHAR(50)" : Sql(Arregla_Sql(Cadena), "", False, True)
        End If
        ' These columns are added on every back end, so ETX on SQL Server ends with the recreated
        ' base columns plus TXTETX and these seven.
        Cadena = "ALTER TABLE ETX ADD FECETX DATE" : Sql(Arregla_Sql(Cadena), "", False, True)
        Cadena = "ALTER TABLE ETX ADD DOCETX CHAR(3)" : Sql(Arregla_Sql(Cadena), "", False, True)
        Cadena = "ALTER TABLE ETX ADD TIPETX CHAR(1)" : Sql(Arregla_Sql(Cadena), "", False, True)
        Cadena = "ALTER TABLE ETX ADD NUMETX DECIMAL" : Sql(Arregla_Sql(Cadena), "", False, True)
        Cadena = "ALTER TABLE ETX ADD LINETX DECIMAL" : Sql(Arregla_Sql(Cadena), "", False, True)
        Cadena = "ALTER TABLE ETX ADD EORETX CHAR(1)" : Sql(Arregla_Sql(Cadena), "", False, True)
        Cadena = "ALTER TABLE ETX ADD PREETX DECIMAL" : Sql(Arregla_Sql(Cadena), "", False, True)
        ' LIKE 'PAR%' removes every PAR row whose code begins with the letters PAR, however many
        ' there are.
        Sql("DELETE FROM PAR WHERE CODPAR LIKE 'PAR%'", "", False, True)
        ' MiVersion is advanced before the final UPDATE so the next step in the chain computes its
        ' number from this new value.
        MiVersion = Mivalor
        STEMP = "UPDATE VERSION SET VER = '" & Mivalor & "'"
        Sql(STEMP, "", False, True)
        Abriendo.Text = "Nueva versión " & Mivalor & " actualizada"
        Application.DoEvents()
    End Sub

    Public Sub Version_66_67()
        Dim Mivalor As String
        Dim CVer As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        Mivalor = Mid(MiVersion, 1, 2) & Format(CVer, "000")
        Dim STEMP As String = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Dim Cadena As String
        Sql(STEMP, "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & Mivalor & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Mivalor & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 = True Then
            On Error Resume Next
        End If

        If SqlServer = True Then
            ' Dropping and recreating ETX on SQL Server discards all its rows and every column not
            ' listed in the CREATE, including TXTETX.
            Cadena = "DROP TABLE ETX" : Sql(Arregla_Sql(Cadena), "", False, True)
            Cadena = "CREATE TABLE ETX ( CODETX DECIMAL,  ARTETX CHAR(15),  DESETX CHAR(65),  CANETX DECIMAL )  " : Sql(Arregla_Sql(Cadena), "", False, True)
            ' The bracketed index statements go straight to Sql without passing through
            ' Arregla_Sql. The unique index on CODETX rejects a second row with the same code.
            Sql("CREATE UNIQUE INDEX [I_ETX] ON [ETX]([CODETX])", "", False, True)

            Sql("DROP TABLE DCP", "", False, True)
            Cadena = "CREATE TABLE DCP ( ARTDCP CHAR(15),  CLIDCP DECIMAL,  DIEDCP DECIMAL,  NETDCP DECIMAL,  DT1DCP DECIMAL,  DT2DCP DECIMAL,  DT3DCP DECIMAL )  " : Sql(Arregla_Sql(Cadena), "", False, True)
            Sql("CREATE UNIQUE INDEX [I_DCP] ON [DCP]([ARTDCP],[CLIDCP],[DIEDCP])", "", False, True)
            ' The recreated DCP lacks TRADCP, which Version_64_65 had added, so it is appended
            ' again after the rebuild.
            Cadena = "ALTER TABLE DCP ADD TRADCP DECIMAL" : Sql(Arregla_Sql(Cadena), "", False, True)

            Sql("DROP TABLE DPD", "", False, True)
            Cadena = "CREATE TABLE DPD ( DOCDPD CHAR(3),  TIPDPD CHAR(1),  NUMDPD DECIMAL,  LINDPD DECIMAL,  OPEDPD DECIMAL,  ARTDPD CHAR(15),  IMPDPD DECIMAL )  " : Sql(Arregla_Sql(Cadena), "", False, True)
            Sql("CREATE UNIQUE INDEX [I_DPD] ON [DPD]([DOCDPD],[TIPDPD],[NUMDPD],[LINDPD])", "", False, True)
            Cadena = "ALTER TABLE DPD ADD CANDPD DECIMAL" : Sql(Arregla_Sql(Cadena), "", False, True)
            Cadena = "ALTER TABLE DPD ADD TOTDPD DECIMAL" : Sql(Arregla_Sql(Cadena), "", False, True)

            ' Each DROP COLUMN and ADD pair recreates the column as DECIMAL. Values stored in it
            ' before are not carried over, so existing rows come back with the column empty.
            Cadena = "ALTER TABLE ART DROP COLUMN GARART" : Sql(Arregla_Sql(Cadena), "", False, True)
            Cadena = "ALTER TABLE ART ADD GARART DECIMAL" : Sql(Arregla_Sql(Cadena), "", False, True)

            Cadena = "ALTER TABLE CES DROP COLUMN TOICES" : Sql(Arregla_Sql(Cadena), "", False, True)
            Cadena = "ALTER TABLE CES ADD TOICES DECIMAL" : Sql(Arregla_Sql(Cadena), "", False, True)

            Cadena = "ALTER TABLE ARA DROP COLUMN PESARA" : Sql(Arregla_Sql(Cadena), "", False, True)
            Cadena = "ALTER TABLE ARA ADD PESARA DECIMAL" : Sql(Arregla_Sql(Cadena), "", False, True)
            Cadena = "ALTER TABLE ARA DROP COLUMN PEIARA" : Sql(Arregla_Sql(Cadena), "", False, True)
            Cadena = "ALTER TABLE ARA ADD PEIARA DECIMAL" : Sql(Arregla_Sql(Cadena), "", False, True)
            Cadena = "ALTER TABLE ARA DROP COLUMN MAXARA" : Sql(Arregla_Sql(Cadena), "", False, True)
            Cadena = "ALTER TABLE ARA ADD MAXARA DECIMAL" : Sql(Arregla_Sql(Cadena), "", False, True)
            Cadena = "ALTER TABLE ARA DROP COLUMN MINARA" : Sql(Arregla_Sql(Cadena), "", False, True)
            Cadena = "ALTER TABLE ARA ADD MINARA DECIMAL" : Sql(Arregla_Sql(Cadena), "", False, True)

            Cadena = "ALTER TABLE DAP DROP COLUMN PCODAP" : Sql(Arregla_Sql(Cadena), "", False, True)
            Cadena = "ALTER TABLE DAP ADD PCODAP DECIMAL" : Sql(Arregla_Sql(Cadena), "", False, True)
            Cadena = "ALTER TABLE DAP DROP COLUMN ICODAP" : Sql(Arregla_Sql(Cadena), "", False, True)
            Cadena = "ALTER TABLE DAP ADD ICODAP DECIMAL" : Sql(Arregla_Sql(Cadena), "", False, True)

            Cadena = "ALTER TABLE DES DROP COLUMN TOTDES" : Sql(Arregla_Sql(Cadena), "", False, True)
            Cadena = "ALTER TABLE DES ADD TOTDES DECIMAL" : Sql(Arregla_Sql(Cadena), "", False, True)

            Cadena = "ALTER TABLE DIE DROP COLUMN IMPDIE" : Sql(Arregla_Sql(Cadena), "", False, True)
            Cadena = "ALTER TABLE DIE ADD IMPDIE DECIMAL" : Sql(Arregla_Sql(Cadena), "", False, True)

            ' CANDMO keeps its data across the type change: values are copied into the temporary
            ' CANDMOX, CANDMO is dropped and re-added as DECIMAL, the values are copied back, and
            ' CANDMOX is dropped. The order matters, because dropping CANDMO before the first copy
            ' would lose the quantities.
            Cadena = "ALTER TABLE DMO ADD CANDMOX DECIMAL" : Sql(Arregla_Sql(Cadena), "", False, True)
            Sql("UPDATE DMO SET CANDMOX = CANDMO", "", False, True)
            Cadena = "ALTER TABLE DMO DROP COLUMN CANDMO" : Sql(Arregla_Sql(Cadena), "", False, True)
            Cadena = "ALTER TABLE DMO ADD CANDMO DECIMAL" : Sql(Arregla_Sql(Cadena), "", False, True)
            Sql("UPDATE DMO SET CANDMO = CANDMOX", "", False, True)
            Cadena = "ALTER TABLE DMO DROP COLUMN CANDMOX" : Sql(Arregla_Sql(Cadena), "", False, True)
        End If
        ' On back ends other than SQL Server, this step runs no schema statements and only
        ' advances the version.
        MiVersion = Mivalor
        STEMP = "UPDATE VERSION SET VER = '" & Mivalor & "'"
        Sql(STEMP, "", False, True)
        Abriendo.Text = "Nueva versión " & Mivalor & " actualizada"
        Application.DoEvents()
    End Sub

    Public Sub Version_65_66()
        Dim Mivalor As String
        Dim CVer As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        Mivalor = Mid(MiVersion, 1, 2) & Format(CVer, "000")
        Dim STEMP As String = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Dim Cadena As String
        Sql(STEMP, "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & Mivalor & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Mivalor & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 = True Then
            On Error Resume Next
        End If

        ' REPCO1 and REPPA1 are recreated as DECIMAL by dropping and re-adding them, so any values
        ' they held before are lost.
        Cadena = "ALTER TABLE CO1 DROP COLUMN REPCO1" : Sql(Arregla_Sql(Cadena), "", False, True)
        Cadena = "ALTER TABLE CO1 ADD REPCO1 DECIMAL" : Sql(Arregla_Sql(Cadena), "", False, True)
        Cadena = "ALTER TABLE PA1 DROP COLUMN REPPA1" : Sql(Arregla_Sql(Cadena), "", False, True)
        Cadena = "ALTER TABLE PA1 ADD REPPA1 DECIMAL" : Sql(Arregla_Sql(Cadena), "", False, True)
        MiVersion = Mivalor
        STEMP = "UPDATE VERSION SET VER = '" & Mivalor & "'"
        Sql(STEMP, "", False, True)
        Abriendo.Text = "Nueva versión " & Mivalor & " actualizada"
        Application.DoEvents()
    End Sub

    Public Sub Version_64_65()
        Dim Mivalor As String
        Dim CVer As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        Mivalor = Mid(MiVersion, 1, 2) & Format(CVer, "000")
        Dim STEMP As String = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Dim Cadena As String
        Sql(STEMP, "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & Mivalor & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Mivalor & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 = True Then
            On Error Resume Next
        End If

        ' TRADCP added here survives only until Version_66_67 rebuilds DCP on SQL Server, which is
        ' why that step adds it again.
        Cadena = "ALTER TABLE DCP ADD TRADCP DECIMAL" : Sql(Arregla_Sql(Cadena), "", False, True)
        Cadena = "ALTER TABLE ENV ADD NUEENV CHAR(1)" : Sql(Arregla_Sql(Cadena), "", False, True)
        MiVersion = Mivalor
        STEMP = "UPDATE VERSION SET VER = '" & Mivalor & "'"
        Sql(STEMP, "", False, True)
        Abriendo.Text = "Nueva versión " & Mivalor & " actualizada"
        Application.DoEvents()
    End Sub

    Public Sub Version_63_64()
        Dim Mivalor As String
        Dim CVer As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        Mivalor = Mid(MiVersion, 1, 2) & Format(CVer, "000")
        Dim STEMP As String = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Dim Cadena As String
        Sql(STEMP, "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & Mivalor & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Mivalor & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 = True Then
            On Error Resume Next
        End If

        ' TXTETX is added on every back end here. On SQL Server it is later lost by the ETX
        ' rebuild in Version_66_67 and restored by Version_67_68.
        Cadena = "ALTER TABLE ETX ADD TXTETX CHAR(50)" : Sql(Arregla_Sql(Cadena), "", False, True)
        MiVersion = Mivalor
        STEMP = "UPDATE VERSION SET VER = '" & Mivalor & "'"
        Sql(STEMP, "", False, True)
        Abriendo.Text = "Nueva versión " & Mivalor & " actualizada"
        Application.DoEvents()
    End Sub

    Public Sub Version_62_63()
        Dim Mivalor As String
        Dim CVer As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        Mivalor = Mid(MiVersion, 1, 2) & Format(CVer, "000")
        Dim STEMP As String = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Dim Cadena As String
        Sql(STEMP, "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & Mivalor & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Mivalor & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 = True Then
            On Error Resume Next
        End If

        ' ETX is created with a unique index on CODETX, so at most one row per code can exist.
        Cadena = "CREATE TABLE ETX ( CODETX DECIMAL,  ARTETX CHAR(15),  DESETX CHAR(65),  CANETX DECIMAL )  " : Sql(Arregla_Sql(Cadena), "", False, True)
        Sql("CREATE UNIQUE INDEX [I_ETX] ON [ETX]([CODETX])", "", False, True)

        MiVersion = Mivalor
        STEMP = "UPDATE VERSION SET VER = '" & Mivalor & "'"
        Sql(STEMP, "", False, True)
        Abriendo.Text = "Nueva versión " & Mivalor & " actualizada"
        Application.DoEvents()
    End Sub

    Public Sub Version_61_62()
        Dim Mivalor As String
        Dim CVer As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        Mivalor = Mid(MiVersion, 1, 2) & Format(CVer, "000")
        Dim STEMP As String = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Dim DT As DataSet
        Sql(STEMP, "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & Mivalor & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Mivalor & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 = True Then
            On Error Resume Next
        End If

        ' The DEC parameter starts at '2' and is raised below when one of the old flags D34 or D56
        ' is set to S.
        Sql("INSERT INTO PAR (CODPAR,VALPAR,NOMPAR) VALUES ('DEC','2','Número decimales en precios')", "", False, True)
        ' Get_Par runs after DEC is inserted but before its value is adjusted below, so it sees
        ' the default '2'.
        Get_Par(False)
        DT = Sel("SELECT * FROM PAR WHERE CODPAR = 'D34'", "", "", False, False, "", "", False)
        ' VALPAR holds the flag value of the D34 row, when that row exists.
        If DT.Tables(0).Rows.Count > 0 AndAlso Trim(DT.Tables(0).Rows(0).Item("VALPAR") & "") = "S" Then
            Sql("UPDATE PAR SET VALPAR = '4' WHERE CODPAR = 'DEC'", "", False, True)
        End If
        ' D56 is checked after D34, so it wins when both are set. For example, D34 = 'S' and D56 =
        ' 'S' leaves DEC at '6', while D34 = 'S' and D56 = 'N' leaves DEC at '4'. A missing row or
        ' a null VALPAR becomes "" through the & "" and leaves DEC unchanged.
        DT = Sel("SELECT * FROM PAR WHERE CODPAR = 'D56'", "", "", False, False, "", "", False)
        If DT.Tables(0).Rows.Count > 0 AndAlso Trim(DT.Tables(0).Rows(0).Item("VALPAR") & "") = "S" Then
            Sql("UPDATE PAR SET VALPAR = '6' WHERE CODPAR = 'DEC'", "", False, True)
        End If
        ' The old D34 and D56 flags are deleted only after their meaning has been folded into DEC.
        Sql("DELETE FROM PAR WHERE CODPAR = 'D34'", "", False, True)
        Sql("DELETE FROM PAR WHERE CODPAR = 'D56'", "", False, True)

        MiVersion = Mivalor
        STEMP = "UPDATE VERSION SET VER = '" & Mivalor & "'"
        Sql(STEMP, "", False, True)
        Abriendo.Text = "Nueva versión " & Mivalor & " actualizada"
        Application.DoEvents()
    End Sub

    Public Sub Version_60_61()
        Dim Mivalor As String
        Dim CVer As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        Mivalor = Mid(MiVersion, 1, 2) & Format(CVer, "000")
        Dim STEMP As String = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Dim Cadena As String
        Sql(STEMP, "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & Mivalor & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Mivalor & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 = True Then
            On Error Resume Next
        End If

        ' DCP is dropped and rebuilt, discarding its rows. The unique index allows one row per
        ' combination of ARTDCP, CLIDCP and DIEDCP.
        Sql("DROP TABLE DCP", "", False, True)
        Cadena = "CREATE TABLE DCP ( ARTDCP CHAR(15),  CLIDCP DECIMAL,  DIEDCP DECIMAL,  NETDCP DECIMAL,  DT1DCP DECIMAL,  DT2DCP DECIMAL,  DT3DCP DECIMAL )  " : Sql(Arregla_Sql(Cadena), "", False, True)
        Sql("CREATE UNIQUE INDEX [I_DCP] ON [DCP]([ARTDCP],[CLIDCP],[DIEDCP])", "", False, True)

        ' As in every step, the new version is stored last, after the rebuild statements have run.
        MiVersion = Mivalor
        STEMP = "UPDATE VERSION SET VER = '" & Mivalor & "'"
        Sql(STEMP, "", False, True)
        Abriendo.Text = "Nueva versión " & Mivalor & " actualizada"
        Application.DoEvents()
    End Sub

End Class
