' Schema upgrade steps for the database, each moving the stored version forward by exactly one
' number. Every method follows the same pattern. It derives the next version from MiVersion and
' writes an X-prefixed marker to VERSION. It then shows progress in Abriendo, runs its DDL or data
' statements through Datos.Sql, sets MiVersion and finally writes the new plain version. Each step
' reads the MiVersion left by the previous one, so the steps only give the right numbers when run
' in ascending order. When SqlServer is true, keys are built as clustered primary keys, otherwise
' as unique indexes with the same name.
Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

    Public Sub Version_1006_1007()
        Dim NewVer As String
        Dim Bas As Integer
        Dim Sql As String
        ' The number is characters 3 to 6 of MiVersion and the first two characters are kept as a
        ' prefix. For example, "011006" gives Mid = "1006", Bas = 1007 and NewVer = "011007";
        ' Format "0000" keeps the four-digit width.
        Bas = Val(Mid(MiVersion, 3, 4)) + 1
        NewVer = Mid(MiVersion, 1, 2) & Format(Bas, "0000")
        ' Until the final UPDATE at the end of the method, VERSION holds "X" plus the old version.
        ' If the step stops midway, the stored value is neither the old nor the new plain version.
        Sql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(Sql, "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & NewVer & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        ' DoEvents lets the label text and wait cursor show before the statements start, since the
        ' method runs on the UI thread.
        Application.DoEvents()

        ' With Iniciando7 set, a failing statement (for example a column that already exists) is
        ' skipped and the step still reaches the version update. Without it, an error leaves
        ' VERSION with the X marker.
        If Iniciando7 Then On Error Resume Next
        ' INCOTCLI is added only when Se_Sustituye_Tabla returns False for CLI; the DPC and BCO
        ' columns below are added in every case.
        If Not Se_Sustituye_Tabla("CLI") Then
            Sql = "ALTER TABLE CLI ADD INCOTCLI VARCHAR(30)"
            Datos.Sql(Sql, "", False, True)
        End If

        Sql = "ALTER TABLE DPC ADD PALDPC INTEGER"
        Datos.Sql(Sql, "", False, True)

        Sql = "ALTER TABLE DPC ADD NCADPC INTEGER"
        Datos.Sql(Sql, "", False, True)

        Sql = "ALTER TABLE BCO ADD XMLREMBCO CHAR(1)"
        Datos.Sql(Sql, "", False, True)

        ' MiVersion must change before the next step runs, because that step computes its own
        ' NewVer from this value.
        MiVersion = NewVer
        Sql = "UPDATE VERSION SET VER = '" & NewVer & "'"
        Datos.Sql(Sql, "", False, True)

        Abriendo.Text = "Nueva versión " & NewVer & " actualizada"
        Application.DoEvents()
    End Sub
    Public Sub Version_1005_1006()
        Dim NewVer As String
        Dim Bas As Integer
        Dim Sql As String
        Dim Sql_ As String
        Bas = Val(Mid(MiVersion, 3, 4)) + 1
        NewVer = Mid(MiVersion, 1, 2) & Format(Bas, "0000")
        Sql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(Sql, "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & NewVer & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        Dim Dts As DataSet, Cfg_Tra As DataRow

        ' TAR is created without a key; the statements that follow add the key on CODTAR
        ' separately for each engine. The CREATE text passes through Arregla_Sql, but the key and
        ' index statements are sent as written.
        Sql_ = "CREATE TABLE TAR ( CODTAR INTEGER NOT NULL," & _
        "  FECTAR DATE NOT NULL," & _
        "  HORTAR DECIMAL NOT NULL," & _
        "  USUTAR CHAR(10) NOT NULL," & _
        "  ESTTAR CHAR(1) NOT NULL DEFAULT 'P'," & _
        "  ACCTAR CHAR(250) " & _
        ")  "

        Sql_ = Arregla_Sql(Sql_)

        Datos.Sql(Sql_, "", False, True)
        ' Both branches make CODTAR unique under the name I_TAR: as a clustered primary key on SQL
        ' Server, otherwise as a unique index.
        If SqlServer Then
            Sql = "ALTER TABLE [TAR] WITH NOCHECK ADD CONSTRAINT [I_TAR] PRIMARY KEY CLUSTERED ([CODTAR]) ON [PRIMARY]"
            Datos.Sql(Sql, "", False, True)
        Else
            Sql = "CREATE UNIQUE INDEX [I_TAR] ON [TAR]([CODTAR])"
            Datos.Sql(Sql, "", False, True)
        End If
        Sql = "CREATE INDEX [I_TAR_EST] ON [TAR]([ESTTAR])"
        Datos.Sql(Sql, "", False, True)

        ' Counts the CFGTAR rows already active before the new one is added. The count decides
        ' ACTCFGTAR below: a count of 2 stores "N", and a count of 0 stores "S", so the new entry
        ' is active only when no other entry is.
        Sql = "SELECT COUNT(*) FROM CFGTAR WHERE ACTCFGTAR = 'S'"
        Dts = Datos.Sel(Sql, "", "", False, False, "", "", False)
        Cfg_Tra = Datos.New_row("CFGTAR")
        Cfg_Tra("NOMCFGTAR") = "BRALETRO-TAR"
        Cfg_Tra("USUCFGTAR") = "TAREAS"
        Cfg_Tra("DESCFGTAR") = "EJECUTAR TAREAS O PETICIONES"
        Cfg_Tra("ACCCFGTAR") = "(FUN-PROCESATAR=)"
        Cfg_Tra("SEMCFGTAR") = "T"
        Cfg_Tra("CADCFGTAR") = 3
        ' The start and end dates are written as day/month/year strings.
        Cfg_Tra("FEICFGTAR") = "01/01/1900"
        Cfg_Tra("FEFCFGTAR") = "31/12/2075"
        ' Rows(0).Item(0) is the single COUNT(*) value returned by the query above.
        If Dts.Tables(0).Rows(0).Item(0) > 0 Then
            Cfg_Tra("ACTCFGTAR") = "N"
        Else
            Cfg_Tra("ACTCFGTAR") = "S"
        End If
        Cfg_Tra("HINCFGTAR") = 0.01
        Cfg_Tra("HFICFGTAR") = 23.59

        ' The row goes through Version7.QuitarNulos and is then written to CFGTAR with
        ' Datos.Graba; it is inserted once, so running this step again adds another row.
        Version7.QuitarNulos(Cfg_Tra, True, False, "")
        Datos.Graba("CFGTAR", Cfg_Tra, "", "", False, "", "", "", "", "")

        ' Any CFGTAR row whose end date falls in 2020 gets the same end date, 31/12/2075, as the
        ' row just inserted.
        Sql = "UPDATE CFGTAR SET FEFCFGTAR = '31/12/2075' WHERE YEAR(FEFCFGTAR) = 2020"
        Datos.Sql(Sql, "", False, True)

        MiVersion = NewVer
        Sql = "UPDATE VERSION SET VER = '" & NewVer & "'"
        Datos.Sql(Sql, "", False, True)

        Abriendo.Text = "Nueva versión " & NewVer & " actualizada"
        Application.DoEvents()
    End Sub
    Public Sub Version_1004_1005()
        Dim NewVer As String
        Dim Bas As Integer
        Dim Sql As String
        Dim Sql_ As String
        Bas = Val(Mid(MiVersion, 3, 4)) + 1
        NewVer = Mid(MiVersion, 1, 2) & Format(Bas, "0000")
        Sql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(Sql, "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & NewVer & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next


        ' Adds two DECIMAL columns to POR; each statement passes through Arregla_Sql before it
        ' runs.
        Sql_ = "ALTER TABLE POR ADD IMPPESPOR DECIMAL"
        Sql_ = Arregla_Sql(Sql_)
        Datos.Sql(Sql_, "", False, True)

        Sql_ = "ALTER TABLE POR ADD IMPVOLPOR DECIMAL"
        Sql_ = Arregla_Sql(Sql_)
        Datos.Sql(Sql_, "", False, True)


        MiVersion = NewVer
        Sql = "UPDATE VERSION SET VER = '" & NewVer & "'"
        Datos.Sql(Sql, "", False, True)

        Abriendo.Text = "Nueva versión " & NewVer & " actualizada"
        Application.DoEvents()
    End Sub
    Public Sub Version_1003_1004()
        Dim NewVer As String
        Dim Bas As Integer
        Dim Sql As String
        Bas = Val(Mid(MiVersion, 3, 4)) + 1
        NewVer = Mid(MiVersion, 1, 2) & Format(Bas, "0000")
        Sql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(Sql, "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & NewVer & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next
        ' KOUARA is the only change in this step, and it is skipped when Se_Sustituye_Tabla
        ' returns True for ARA; the version still advances either way.
        If Not Se_Sustituye_Tabla("ARA") Then
            Sql = "ALTER TABLE ARA ADD KOUARA CHAR(1)"
            Datos.Sql(Sql, "", False, True)
        End If

        MiVersion = NewVer
        Sql = "UPDATE VERSION SET VER = '" & NewVer & "'"
        Datos.Sql(Sql, "", False, True)

        Abriendo.Text = "Nueva versión " & NewVer & " actualizada"
        Application.DoEvents()
    End Sub
    Public Sub Version_1002_1003()
        Dim NewVer As String
        Dim Bas As Integer
        Dim Sql As String
        Dim Sql_ As String
        Bas = Val(Mid(MiVersion, 3, 4)) + 1
        NewVer = Mid(MiVersion, 1, 2) & Format(Bas, "0000")
        Sql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(Sql, "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & NewVer & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next


        ' The three DECIMAL columns on CES go through Arregla_Sql. The CPC, WDPE and DPC columns
        ' that follow are sent as written.
        Sql_ = "ALTER TABLE CES ADD DIXORICES DECIMAL"
        Sql_ = Arregla_Sql(Sql_)
        Datos.Sql(Sql_, "", False, True)

        Sql_ = "ALTER TABLE CES ADD DIYORICES DECIMAL"
        Sql_ = Arregla_Sql(Sql_)
        Datos.Sql(Sql_, "", False, True)

        Sql_ = "ALTER TABLE CES ADD DIZORICES DECIMAL"
        Sql_ = Arregla_Sql(Sql_)
        Datos.Sql(Sql_, "", False, True)


        Sql = "ALTER TABLE CPC ADD SITUACPC CHAR(1)"
        Datos.Sql(Sql, "", False, True)

        ' WDPE and DPC get the same pair of VARCHAR(50) columns, FEETXT and CANTXT, added one
        ' statement at a time.
        Sql = "ALTER TABLE WDPE ADD FEETXTWDPE VARCHAR(50)"
        Datos.Sql(Sql, "", False, True)
        Sql = "ALTER TABLE WDPE ADD CANTXTWDPE VARCHAR(50)"
        Datos.Sql(Sql, "", False, True)

        Sql = "ALTER TABLE DPC ADD FEETXTDPC VARCHAR(50)"
        Datos.Sql(Sql, "", False, True)
        Sql = "ALTER TABLE DPC ADD CANTXTDPC VARCHAR(50)"
        Datos.Sql(Sql, "", False, True)


        MiVersion = NewVer
        Sql = "UPDATE VERSION SET VER = '" & NewVer & "'"
        Datos.Sql(Sql, "", False, True)

        Abriendo.Text = "Nueva versión " & NewVer & " actualizada"
        Application.DoEvents()
    End Sub
    Public Sub Version_1001_1002()
        Dim NewVer As String
        Dim Bas As Integer
        Dim Sql As String
        Dim Sql_ As String
        Bas = Val(Mid(MiVersion, 3, 4)) + 1
        NewVer = Mid(MiVersion, 1, 2) & Format(Bas, "0000")
        Sql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(Sql, "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & NewVer & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next


        ' HCLI and HPRO each get a matching INTEGER column, and CFA gets two VARCHAR(30) columns;
        ' all four statements go through Arregla_Sql.
        Sql_ = "ALTER TABLE HCLI ADD DIEHCLI INTEGER"
        Sql_ = Arregla_Sql(Sql_)
        Datos.Sql(Sql_, "", False, True)

        Sql_ = "ALTER TABLE HPRO ADD DIEHPRO INTEGER"
        Sql_ = Arregla_Sql(Sql_)
        Datos.Sql(Sql_, "", False, True)

        Sql_ = "ALTER TABLE CFA ADD GUIACFA VARCHAR(30)"
        Sql_ = Arregla_Sql(Sql_)
        Datos.Sql(Sql_, "", False, True)

        Sql_ = "ALTER TABLE CFA ADD CERTCFA VARCHAR(30)"
        Sql_ = Arregla_Sql(Sql_)
        Datos.Sql(Sql_, "", False, True)

        MiVersion = NewVer
        Sql = "UPDATE VERSION SET VER = '" & NewVer & "'"
        Datos.Sql(Sql, "", False, True)

        Abriendo.Text = "Nueva versión " & NewVer & " actualizada"
        Application.DoEvents()
    End Sub
    Public Sub Version_1000_1001()
        Dim NewVer As String
        Dim Bas As Integer
        Dim Sql As String
        Dim Sql_ As String
        Bas = Val(Mid(MiVersion, 3, 4)) + 1
        NewVer = Mid(MiVersion, 1, 2) & Format(Bas, "0000")
        Sql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(Sql, "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & NewVer & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        ' Widens GRUARA to VARCHAR(40), the same length as the GRUARADF5 and GRUARADF1 columns
        ' added further down.
        Sql_ = Arregla_Sql("ALTER TABLE ARA ALTER COLUMN GRUARA VARCHAR(40)")
        Datos.Sql(Sql_, "", False, True)

        ' PESMEDART is added only when Se_Sustituye_Tabla returns False for ART; the DF1, DES and
        ' DF5 columns are added in every case.
        If Not Se_Sustituye_Tabla("ART") Then
            Sql_ = "ALTER TABLE ART ADD PESMEDART DECIMAL"
            Sql_ = Arregla_Sql(Sql_)
            Datos.Sql(Sql_, "", False, True)
        End If

        Sql_ = "ALTER TABLE DF1 ADD TIPCESDF1 CHAR(1)"
        Sql_ = Arregla_Sql(Sql_)
        Datos.Sql(Sql_, "", False, True)
        Sql_ = "ALTER TABLE DES ADD SUSDES CHAR(1)"
        Sql_ = Arregla_Sql(Sql_)
        Datos.Sql(Sql_, "", False, True)

        ' DF5 and DF1 receive the same pairs of columns, GRUARA at 40 characters and OB1ARA at 65,
        ' one statement for each table.
        Sql_ = "ALTER TABLE DF5 ADD GRUARADF5 VARCHAR(40)"
        Sql_ = Arregla_Sql(Sql_)
        Datos.Sql(Sql_, "", False, True)
        Sql_ = "ALTER TABLE DF1 ADD GRUARADF1 VARCHAR(40)"
        Sql_ = Arregla_Sql(Sql_)
        Datos.Sql(Sql_, "", False, True)

        Sql_ = "ALTER TABLE DF5 ADD OB1ARADF5 VARCHAR(65)"
        Sql_ = Arregla_Sql(Sql_)
        Datos.Sql(Sql_, "", False, True)
        Sql_ = "ALTER TABLE DF1 ADD OB1ARADF1 VARCHAR(65)"
        Sql_ = Arregla_Sql(Sql_)
        Datos.Sql(Sql_, "", False, True)


        MiVersion = NewVer
        Sql = "UPDATE VERSION SET VER = '" & NewVer & "'"
        Datos.Sql(Sql, "", False, True)

        Abriendo.Text = "Nueva versión " & NewVer & " actualizada"
        Application.DoEvents()
    End Sub
    Public Sub Version_999_1000()
        Dim NewVer As String
        Dim Bas As Integer
        Dim Sql As String
        ' This step reads only three digits, because the stored number still has three. For
        ' example, "01999" gives 999 + 1 = 1000, and Format "0000" gives "011000". The string
        ' grows by one character, and later steps read four digits from position 3.
        Bas = Val(Mid(MiVersion, 3, 3)) + 1
        NewVer = Mid(MiVersion, 1, 2) & Format(Bas, "0000")
        Sql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(Sql, "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & NewVer & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        ' There are no schema statements in this step; only the version number moves from three to
        ' four digits.
        If Iniciando7 Then On Error Resume Next

        MiVersion = NewVer
        Sql = "UPDATE VERSION SET VER = '" & NewVer & "'"
        Datos.Sql(Sql, "", False, True)

        Abriendo.Text = "Nueva versión " & NewVer & " actualizada"
        Application.DoEvents()
    End Sub
    Public Sub Version_998_999()
        Dim NewVer As String
        Dim Bas As Integer
        Dim Sql As String
        Dim Dts As DataSet
        ' Three digits in and three digits out. For example, "01998" gives 998 + 1 = 999 and
        ' Format "000" gives "01999".
        Bas = Val(Mid(MiVersion, 3, 3)) + 1
        NewVer = Mid(MiVersion, 1, 2) & Format(Bas, "000")
        Sql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(Sql, "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & NewVer & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        ' WHERE 1=0 returns no rows but still fills the column list. IndexOf returns -1 only when
        ' A_PROARA is missing, so the column is added only if it is absent.
        Sql = "SELECT * FROM ARA WHERE 1=0"
        Dts = Datos.Sel(Sql, "", "", False, False, "", "", False)
        If Dts.Tables(0).Columns.IndexOf("A_PROARA") = -1 Then
            Sql = Arregla_Sql("ALTER TABLE ARA ADD A_PROARA INTEGER")
            Datos.Sql(Sql, "", False, True)
        End If

        MiVersion = NewVer
        Sql = "UPDATE VERSION SET VER = '" & NewVer & "'"
        Datos.Sql(Sql, "", False, True)

        Abriendo.Text = "Nueva versión " & NewVer & " actualizada"
        Application.DoEvents()

    End Sub
    Public Sub Version_997_998()
        Dim NewVer As String
        Dim Bas As Integer
        Dim Sql As String
        Bas = Val(Mid(MiVersion, 3, 3)) + 1
        NewVer = Mid(MiVersion, 1, 2) & Format(Bas, "000")
        Sql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(Sql, "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & NewVer & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        ' On SQL Server, NOT NULL DEFAULT 0 fills existing DEXT rows with 0, so FAMDEXT can join
        ' the primary key built below. The other branch adds a plain INTEGER column.
        If SqlServer Then
            Sql = "ALTER TABLE DEXT ADD FAMDEXT INTEGER NOT NULL DEFAULT 0"
            Sql = Arregla_Sql(Sql)
            Datos.Sql(Sql, "", False, True)
        Else
            Sql = "ALTER TABLE DEXT ADD FAMDEXT INTEGER"
            Sql = Arregla_Sql(Sql)
            Datos.Sql(Sql, "", False, True)
        End If
        ' The old I_DEXT must be dropped before a key with the same name can be created again. The
        ' new key includes FAMDEXT, so it becomes CODDEXT, ARTDEXT and FAMDEXT.
        Sql = "ALTER TABLE [DEXT] DROP CONSTRAINT [I_DEXT]"
        Datos.Sql(Sql, "", False, True)
        If SqlServer Then
            Sql = "ALTER TABLE [DEXT] WITH NOCHECK ADD CONSTRAINT [I_DEXT] PRIMARY KEY CLUSTERED ([CODDEXT],[ARTDEXT],[FAMDEXT]) ON [PRIMARY]"
            Datos.Sql(Sql, "", False, True)
        Else
            Sql = "CREATE UNIQUE INDEX [I_DEXT] ON [DEXT]([CODDEXT],[ARTDEXT],[FAMDEXT])"
            Datos.Sql(Sql, "", False, True)
        End If

        ' Removes every PAR row whose CODPAR starts with TPVVA.
        Sql = "DELETE FROM PAR WHERE CODPAR LIKE 'TPVVA%'"
        Datos.Sql(Sql, "", False, True)


        MiVersion = NewVer
        Sql = "UPDATE VERSION SET VER = '" & NewVer & "'"
        Datos.Sql(Sql, "", False, True)

        Abriendo.Text = "Nueva versión " & NewVer & " actualizada"
        Application.DoEvents()
    End Sub
End Class
