' Holds five schema-upgrade steps of FR_INICIO, each moving the stored database version forward by
' one number. Every step derives the next version from the shared MiVersion, stores an X-prefixed
' marker in VERSION, shows progress in the Abriendo label, runs its own statements for the
' SqlServer or non-SqlServer case, and then writes the new number back to both MiVersion and
' VERSION. The steps must run in ascending order, because each reads the version left by the one
' before. Later steps also build on earlier ones: the DPCL table created in Version_658_659 is
' dropped and rebuilt in Version_659_660.
#Region "Imports"
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Math
Imports System.Data
Imports System.Data.SqlClient
Imports System.Environment
Imports System.Management
Imports System.Management.ManagementBaseObject
Imports MailKit.Net.Imap
Imports MailKit.Net.Smtp
Imports MailKit.Net.Pop3
Imports MimeKit
Imports MailKit
Imports System.Drawing.Printing
#End Region

Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Fills empty UNICAJART values with 1, then adds a UNICAJPART column and seeds it from
    ''' UNICAJART wherever that value differs from 1.
    ''' </summary>
    Public Sub Version_662_663()
        Dim SQL, GIGA, VerNum As String
        Dim NumVer As Integer
        ' The three characters from position 3 are read as a number and incremented. For example,
        ' "01662" gives "662", then 662 + 1 = 663. Val returns 0 for non-numeric text, which would
        ' give 1.
        NumVer = CInt(Val(Mid(MiVersion, 3, 3)) + 1)
        ' The first two characters are kept and the number is zero-padded to three digits, so
        ' "01662" becomes "01663". A value of 1000 or more is not cut to three digits, so the
        ' result grows by one character.
        VerNum = Mid(MiVersion, 1, 2) & Format(NumVer, "000")
        ' Until the final UPDATE in this method, VERSION holds the old number prefixed with X. A
        ' step that stops partway therefore leaves that marker in place instead of the new number.
        SQL = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(SQL, "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & VerNum & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & VerNum & ". Espere..."
        Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Application.DoEvents()
        ' When Iniciando7 is set, any failing statement from here on is skipped and the method
        ' goes on to write the new version. Otherwise an error leaves the method with VERSION
        ' still X-marked.
        If Iniciando7 Then On Error Resume Next
        ' This runs before UNICAJPART exists. After it, UNICAJART is never 0 or NULL, so the copy
        ' further down only touches values other than 1.
        SQL = "UPDATE ART SET UNICAJART = 1 WHERE UNICAJART = 0 OR UNICAJART IS NULL"
        Datos.Sql(SQL, "", False, True)
        If SqlServer Then
            ' The SQL Server branch declares a default of 1. The other branch declares the column
            ' with no default.
            GIGA = "ALTER TABLE ART ADD UNICAJPART DECIMAL DEFAULT 1"
            SQL = Arregla_Sql(GIGA)
            Datos.Sql(SQL, "", False, True)
        Else
            GIGA = "ALTER TABLE ART ADD UNICAJPART DECIMAL"
            SQL = Arregla_Sql(GIGA)
            Datos.Sql(SQL, "", False, True)
        End If
        If SqlServer Then
            ' The two branches select the same rows; ISNULL is used on SQL Server, and the OR IS
            ' NULL form is used elsewhere. Rows whose UNICAJART equals 1 are not touched by the
            ' copy and keep whatever value the column addition gave them.
            SQL = "UPDATE ART SET UNICAJPART = UNICAJART WHERE ISNULL(UNICAJART,0) <> 1"
            Datos.Sql(SQL, "", False, True)
        Else
            SQL = "UPDATE ART SET UNICAJPART = UNICAJART WHERE UNICAJART <> 1 OR UNICAJART IS NULL"
            Datos.Sql(SQL, "", False, True)
        End If
        ' MiVersion is updated in memory before VERSION, so the next step in the chain computes
        ' its number from the value just reached.
        MiVersion = VerNum
        SQL = "UPDATE VERSION SET VER = '" & VerNum & "'"
        Datos.Sql(SQL, "", False, True)
        Abriendo.Text = "Nueva versión " & VerNum & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds an ACTINM flag column to INM and fills it from BLQINM for every row.
    ''' </summary>
    Public Sub Version_661_662()
        Dim SQL, GIGA, VerNum As String
        Dim NumVer As Integer
        NumVer = CInt(Val(Mid(MiVersion, 3, 3)) + 1)
        VerNum = Mid(MiVersion, 1, 2) & Format(NumVer, "000")
        SQL = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(SQL, "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & VerNum & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & VerNum & ". Espere..."
        Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next
        If SqlServer Then
            ' On SQL Server the column is NOT NULL with default 'S', so existing rows receive 'S'
            ' as the column is added. The other branch adds a nullable column with no default.
            GIGA = "ALTER TABLE INM ADD ACTINM CHAR(1) NOT NULL DEFAULT 'S'"
            SQL = Arregla_Sql(GIGA)
            Datos.Sql(SQL, "", False, True)
        Else
            GIGA = "ALTER TABLE INM ADD ACTINM CHAR(1)"
            SQL = Arregla_Sql(GIGA)
            Datos.Sql(SQL, "", False, True)
        End If
        ' Runs with no WHERE clause, so every row's ACTINM is replaced by its BLQINM value,
        ' including the 'S' default just set on SQL Server.
        SQL = "UPDATE INM SET ACTINM = BLQINM"
        Datos.Sql(SQL, "", False, True)
        MiVersion = VerNum
        SQL = "UPDATE VERSION SET VER = '" & VerNum & "'"
        Datos.Sql(SQL, "", False, True)
        Abriendo.Text = "Nueva versión " & VerNum & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Creates the CFGEXP table with a unique key on code, user and line.
    ''' </summary>
    Public Sub Version_660_661()
        Dim SQL, GIGA, VerNum As String
        Dim NumVer As Integer
        NumVer = CInt(Val(Mid(MiVersion, 3, 3)) + 1)
        VerNum = Mid(MiVersion, 1, 2) & Format(NumVer, "000")
        SQL = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(SQL, "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & VerNum & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & VerNum & ". Espere..."
        Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next
        ' The CREATE text goes through Arregla_Sql before it is executed. COLCFGEXP and CAMCFGEXP
        ' are declared as MEMO here.
        GIGA = "CREATE TABLE CFGEXP(CODCFGEXP CHAR(15) NOT NULL,USUCFGEXP CHAR(10) NOT NULL,LINCFGEXP INT NOT NULL,NOMCFGEXP VARCHAR(35),COLCFGEXP MEMO NOT NULL,CAMCFGEXP MEMO NOT NULL)"
        If Not SqlServer Then GIGA = Replace(GIGA, "DEFAULT (0)", "")
        SQL = Arregla_Sql(GIGA)
        Datos.Sql(SQL, "", False, True)
        If SqlServer Then
            ' SQL Server gets a clustered primary key, and other databases get a unique index. In
            ' both cases the key is the same three columns, so two rows cannot share a code, user
            ' and line combination.
            SQL = "ALTER TABLE [CFGEXP] WITH NOCHECK ADD CONSTRAINT [I_CFGEXP] PRIMARY KEY CLUSTERED ([CODCFGEXP],[USUCFGEXP],[LINCFGEXP]) ON [PRIMARY]"
            Datos.Sql(SQL, "", False, True)
        Else
            SQL = "CREATE UNIQUE INDEX [I_CFGEXP] ON [CFGEXP]([CODCFGEXP],[USUCFGEXP],[LINCFGEXP])"
            Datos.Sql(SQL, "", False, True)
        End If
        MiVersion = VerNum
        SQL = "UPDATE VERSION SET VER = '" & VerNum & "'"
        Datos.Sql(SQL, "", False, True)
        Abriendo.Text = "Nueva versión " & VerNum & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Rebuilds DPCL with an extra LLLDPCL column that becomes part of its key.
    ''' </summary>
    Public Sub Version_659_660()
        Dim SQL, GIGA, VerNum As String
        Dim NumVer As Integer
        NumVer = CInt(Val(Mid(MiVersion, 3, 3)) + 1)
        VerNum = Mid(MiVersion, 1, 2) & Format(NumVer, "000")
        SQL = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(SQL, "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & VerNum & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & VerNum & ". Espere..."
        Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next
        ' Dropping the table discards any rows the previous step's DPCL already held. If the table
        ' does not exist and Iniciando7 is set, the error is skipped and the CREATE below still
        ' runs.
        SQL = "DROP TABLE DPCL"
        Datos.Sql(SQL, "", False, True)
        ' This matches the definition from Version_658_659, plus LLLDPCL INT NOT NULL placed after
        ' LINDPCL.
        GIGA = "CREATE TABLE DPCL(DOCDPCL CHAR(3) NOT NULL,TIPDPCL CHAR(1) NOT NULL,CDCDPCL INT NOT NULL,LINDPCL INT NOT NULL,LLLDPCL INT NOT NULL,CODDPCL CHAR(15) NOT NULL,CANDPCL DECIMAL NOT NULL,EANDPCL CHAR(13) NOT NULL)"
        If Not SqlServer Then GIGA = Replace(GIGA, "DEFAULT (0)", "")
        SQL = Arregla_Sql(GIGA)
        Datos.Sql(SQL, "", False, True)
        If SqlServer Then
            ' The key widens from four to five columns, so rows that share document, type, number
            ' and line are allowed as long as LLLDPCL differs.
            SQL = "ALTER TABLE [DPCL] WITH NOCHECK ADD CONSTRAINT [I_DPCL] PRIMARY KEY CLUSTERED ([DOCDPCL],[TIPDPCL],[CDCDPCL],[LINDPCL],[LLLDPCL]) ON [PRIMARY]"
            Datos.Sql(SQL, "", False, True)
        Else
            SQL = "CREATE UNIQUE INDEX [I_DPCL] ON [DPCL]([DOCDPCL],[TIPDPCL],[CDCDPCL],[LINDPCL],[LLLDPCL])"
            Datos.Sql(SQL, "", False, True)
        End If
        MiVersion = VerNum
        SQL = "UPDATE VERSION SET VER = '" & VerNum & "'"
        Datos.Sql(SQL, "", False, True)
        Abriendo.Text = "Nueva versión " & VerNum & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Creates the first form of DPCL, keyed on DOCDPCL, TIPDPCL, CDCDPCL and LINDPCL.
    ''' </summary>
    Public Sub Version_658_659()
        Dim SQL, GIGA, VerNum As String
        Dim NumVer As Integer
        NumVer = CInt(Val(Mid(MiVersion, 3, 3)) + 1)
        VerNum = Mid(MiVersion, 1, 2) & Format(NumVer, "000")
        SQL = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(SQL, "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & VerNum & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & VerNum & ". Espere..."
        Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next
        GIGA = "CREATE TABLE DPCL(DOCDPCL CHAR(3) NOT NULL,TIPDPCL CHAR(1) NOT NULL,CDCDPCL INT NOT NULL,LINDPCL INT NOT NULL,CODDPCL CHAR(15) NOT NULL,CANDPCL DECIMAL NOT NULL,EANDPCL CHAR(13) NOT NULL)"
        If Not SqlServer Then GIGA = Replace(GIGA, "DEFAULT (0)", "")
        SQL = Arregla_Sql(GIGA)
        Datos.Sql(SQL, "", False, True)
        If SqlServer Then
            ' As in the other steps, SQL Server gets a clustered primary key and other databases
            ' get a unique index on the same columns.
            SQL = "ALTER TABLE [DPCL] WITH NOCHECK ADD CONSTRAINT [I_DPCL] PRIMARY KEY CLUSTERED ([DOCDPCL],[TIPDPCL],[CDCDPCL],[LINDPCL]) ON [PRIMARY]"
            Datos.Sql(SQL, "", False, True)
        Else
            SQL = "CREATE UNIQUE INDEX [I_DPCL] ON [DPCL]([DOCDPCL],[TIPDPCL],[CDCDPCL],[LINDPCL])"
            Datos.Sql(SQL, "", False, True)
        End If
        MiVersion = VerNum
        SQL = "UPDATE VERSION SET VER = '" & VerNum & "'"
        Datos.Sql(SQL, "", False, True)
        Abriendo.Text = "Nueva versión " & VerNum & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Removes series rows from eight series tables (SERCRC, SERCPC, SERCAC, SERCFC, SERCRP,
    ''' SERCPP, SERCAP, SERCFP) unless a matching ACU counter shows a non-zero NUMACU. Nothing is
    ''' removed unless parameter SERIEDOC is "S".
    ''' </summary>
    Public Sub Version_657_658()
        Dim SQL, VerNum As String
        Dim NumVer As Integer
        Dim Tabla2, Tabla As DataSet
        Dim FilaTabla As DataRow
        Dim Migrar As Boolean
        NumVer = CInt(Val(Mid(MiVersion, 3, 3)) + 1)
        VerNum = Mid(MiVersion, 1, 2) & Format(NumVer, "000")
        SQL = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(SQL, "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & VerNum & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & VerNum & ". Espere..."
        Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next
        ' When SERIEDOC is anything other than "S", all eight loops are skipped and only the
        ' version number advances.
        If Par("SERIEDOC") = "S" Then
            SQL = "SELECT * FROM SERCRC"
            Tabla = Datos.Sel(SQL, "", "", False, False, "", "", False)
            ' Every table is handled by the same pattern: look up the ACU counter for each series
            ' code, then delete the series row when the counter is absent or zero.
            For Each FilaTabla In Tabla.Tables(0).Rows
                ' Only the third character of the series code selects the counter. For example,
                ' code "FAB" gives 'SERIE-CRC-B'. Codes that share a third character therefore
                ' share one counter.
                SQL = "SELECT * FROM ACU WHERE DESACU = 'SERIE-CRC-" & Mid(FilaTabla("CODSERCRC"), 3, 1) & "'"
                Tabla2 = Datos.Sel(SQL, "", "", False, False, "", "", False)
                Migrar = True
                ' A non-zero row count is treated as True. When no ACU row exists, Migrar stays
                ' True and the series row is deleted.
                If Tabla2.Tables(0).Rows.Count Then
                    ' Only the first returned ACU row is checked. Any non-zero NUMACU keeps the
                    ' series.
                    If Tabla2.Tables(0).Rows(0)("NUMACU") <> 0 Then Migrar = False
                End If
                If Migrar Then
                    ' The delete uses the full code, not just the third character. Deleting is
                    ' safe here because the loop walks the rows already loaded into Tabla, not the
                    ' live table.
                    SQL = "DELETE FROM SERCRC WHERE CODSERCRC = '" & FilaTabla("CODSERCRC") & "'"
                    Datos.Sql(SQL, "", False, True)
                End If
            Next
            SQL = "SELECT * FROM SERCPC"
            Tabla = Datos.Sel(SQL, "", "", False, False, "", "", False)
            For Each FilaTabla In Tabla.Tables(0).Rows
                ' Same check as the SERCRC loop, with the CPC prefix.
                SQL = "SELECT * FROM ACU WHERE DESACU = 'SERIE-CPC-" & Mid(FilaTabla("CODSERCPC"), 3, 1) & "'"
                Tabla2 = Datos.Sel(SQL, "", "", False, False, "", "", False)
                Migrar = True
                If Tabla2.Tables(0).Rows.Count Then
                    If Tabla2.Tables(0).Rows(0)("NUMACU") <> 0 Then Migrar = False
                End If
                If Migrar Then
                    SQL = "DELETE FROM SERCPC WHERE CODSERCPC = '" & FilaTabla("CODSERCPC") & "'"
                    Datos.Sql(SQL, "", False, True)
                End If
            Next
            SQL = "SELECT * FROM SERCAC"
            Tabla = Datos.Sel(SQL, "", "", False, False, "", "", False)
            For Each FilaTabla In Tabla.Tables(0).Rows
                ' Same check with the CAC prefix.
                SQL = "SELECT * FROM ACU WHERE DESACU = 'SERIE-CAC-" & Mid(FilaTabla("CODSERCAC"), 3, 1) & "'"
                Tabla2 = Datos.Sel(SQL, "", "", False, False, "", "", False)
                Migrar = True
                If Tabla2.Tables(0).Rows.Count Then
                    If Tabla2.Tables(0).Rows(0)("NUMACU") <> 0 Then Migrar = False
                End If
                If Migrar Then
                    SQL = "DELETE FROM SERCAC WHERE CODSERCAC = '" & FilaTabla("CODSERCAC") & "'"
                    Datos.Sql(SQL, "", False, True)
                End If
            Next
            SQL = "SELECT * FROM SERCFC"
            Tabla = Datos.Sel(SQL, "", "", False, False, "", "", False)
            For Each FilaTabla In Tabla.Tables(0).Rows
                ' Same check with the CFC prefix.
                SQL = "SELECT * FROM ACU WHERE DESACU = 'SERIE-CFC-" & Mid(FilaTabla("CODSERCFC"), 3, 1) & "'"
                Tabla2 = Datos.Sel(SQL, "", "", False, False, "", "", False)
                Migrar = True
                If Tabla2.Tables(0).Rows.Count Then
                    If Tabla2.Tables(0).Rows(0)("NUMACU") <> 0 Then Migrar = False
                End If
                If Migrar Then
                    SQL = "DELETE FROM SERCFC WHERE CODSERCFC = '" & FilaTabla("CODSERCFC") & "'"
                    Datos.Sql(SQL, "", False, True)
                End If
            Next
            SQL = "SELECT * FROM SERCRP"
            Tabla = Datos.Sel(SQL, "", "", False, False, "", "", False)
            For Each FilaTabla In Tabla.Tables(0).Rows
                ' Same check with the CRP prefix.
                SQL = "SELECT * FROM ACU WHERE DESACU = 'SERIE-CRP-" & Mid(FilaTabla("CODSERCRP"), 3, 1) & "'"
                Tabla2 = Datos.Sel(SQL, "", "", False, False, "", "", False)
                Migrar = True
                If Tabla2.Tables(0).Rows.Count Then
                    If Tabla2.Tables(0).Rows(0)("NUMACU") <> 0 Then Migrar = False
                End If
                If Migrar Then
                    SQL = "DELETE FROM SERCRP WHERE CODSERCRP = '" & FilaTabla("CODSERCRP") & "'"
                    Datos.Sql(SQL, "", False, True)
                End If
            Next
            SQL = "SELECT * FROM SERCPP"
            Tabla = Datos.Sel(SQL, "", "", False, False, "", "", False)
            For Each FilaTabla In Tabla.Tables(0).Rows
                ' Same check with the CPP prefix.
                SQL = "SELECT * FROM ACU WHERE DESACU = 'SERIE-CPP-" & Mid(FilaTabla("CODSERCPP"), 3, 1) & "'"
                Tabla2 = Datos.Sel(SQL, "", "", False, False, "", "", False)
                Migrar = True
                If Tabla2.Tables(0).Rows.Count Then
                    If Tabla2.Tables(0).Rows(0)("NUMACU") <> 0 Then Migrar = False
                End If
                If Migrar Then
                    SQL = "DELETE FROM SERCPP WHERE CODSERCPP = '" & FilaTabla("CODSERCPP") & "'"
                    Datos.Sql(SQL, "", False, True)
                End If
            Next
            SQL = "SELECT * FROM SERCAP"
            Tabla = Datos.Sel(SQL, "", "", False, False, "", "", False)
            For Each FilaTabla In Tabla.Tables(0).Rows
                ' Same check with the CAP prefix.
                SQL = "SELECT * FROM ACU WHERE DESACU = 'SERIE-CAP-" & Mid(FilaTabla("CODSERCAP"), 3, 1) & "'"
                Tabla2 = Datos.Sel(SQL, "", "", False, False, "", "", False)
                Migrar = True
                If Tabla2.Tables(0).Rows.Count Then
                    If Tabla2.Tables(0).Rows(0)("NUMACU") <> 0 Then Migrar = False
                End If
                If Migrar Then
                    SQL = "DELETE FROM SERCAP WHERE CODSERCAP = '" & FilaTabla("CODSERCAP") & "'"
                    Datos.Sql(SQL, "", False, True)
                End If
            Next
            SQL = "SELECT * FROM SERCFP"
            Tabla = Datos.Sel(SQL, "", "", False, False, "", "", False)
            For Each FilaTabla In Tabla.Tables(0).Rows
                ' Same check with the CFP prefix.
                SQL = "SELECT * FROM ACU WHERE DESACU = 'SERIE-CFP-" & Mid(FilaTabla("CODSERCFP"), 3, 1) & "'"
                Tabla2 = Datos.Sel(SQL, "", "", False, False, "", "", False)
                Migrar = True
                If Tabla2.Tables(0).Rows.Count Then
                    If Tabla2.Tables(0).Rows(0)("NUMACU") <> 0 Then Migrar = False
                End If
                ' SERCFP is the only table with an exception: the code "FAG" is always kept,
                ' whatever its counter says.
                If FilaTabla("CODSERCFP") = "FAG" Then Migrar = False
                If Migrar Then
                    SQL = "DELETE FROM SERCFP WHERE CODSERCFP = '" & FilaTabla("CODSERCFP") & "'"
                    Datos.Sql(SQL, "", False, True)
                End If
            Next
        End If
        ' The version advances even when SERIEDOC is not "S", so this step runs only once per
        ' database.
        MiVersion = VerNum
        SQL = "UPDATE VERSION SET VER = '" & VerNum & "'"
        Datos.Sql(SQL, "", False, True)
        Abriendo.Text = "Nueva versión " & VerNum & " actualizada"
        Application.DoEvents()
    End Sub

End Class
