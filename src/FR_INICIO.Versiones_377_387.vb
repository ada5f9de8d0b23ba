' Holds ten database upgrade steps, each moving the stored schema version up by one number by
' altering tables and rewriting rows of the PAR parameter table. Every step uses the same frame:
' derive the target version from MiVersion, write the current version with an X prefix into
' VERSION, log and show progress on Abriendo, run its own statements, then store the target in
' both MiVersion and VERSION. Because each step reads MiVersion and leaves it at its own target,
' calling the steps one after another in ascending order advances one number per call. DDL text
' passes through Arregla_Sql before Datos.Sql runs it, and several steps branch on SqlServer to
' pick engine-specific syntax.
Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Widens PAR.VALPAR, rewrites the ERDATOSCOB column list, adds two decimal columns each to COB
    ''' and PAG, and for three company configurations replaces the ERDATOSART list.
    ''' </summary>
    Public Sub Version_386_387()
        Dim MiV As String, MiNV As Integer : Dim Sql, Sql2 As String
        ' The first two characters are kept and characters three to five are read as a number and
        ' incremented, e.g. a version ending in 386 gives MiNV 387, formatted "387"; an ending of
        ' 099 gives "100", and a non-numeric ending makes Val return 0, giving "001".
        MiNV = Val(Mid(MiVersion, 3, 3)) + 1 : MiV = Mid(MiVersion, 1, 2) + Format(MiNV, "000")
        ' Until the final statement of this method runs, VERSION holds the old version prefixed
        ' with X, so a step that stops early leaves that marked value stored instead of the new
        ' one.
        Sql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'" : Datos.Sql(Sql)
        Depura("Actualizando versión " & MiVersion & " a " & MiV & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiV & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        ' Only when Iniciando7 is set is each failing statement below skipped, for example adding
        ' a column that already exists; otherwise the first error leaves the method before
        ' MiVersion and VERSION are moved to the new number.
        If Iniciando7 Then On Error Resume Next

        ' The column is widened before the update below so that the field list, about 160
        ' characters, fits in VALPAR.
        Sql2 = "ALTER TABLE PAR ALTER COLUMN VALPAR CHAR(200)"
        Sql = Arregla_Sql(Sql2) : Datos.Sql(Sql, "", False)
        ' The list already names VIMPCOB and VGASCOB, which are only added to COB further down in
        ' this method.
        Sql = "UPDATE PAR SET VALPAR = 'DOCCOB,TIPCOB,CDCCOB,NRCCOB,ORDCOB,CLICOB,FECCOB,FEVCOB,HOYCOB,OPECOB,IMPCOB,BDECOB,AGECOB,OBSCOB,JUSCOB,FPACOB,USUCOB,CAJCOB,HORCOB,ESTCCOB,TALCOB,VIMPCOB,VGASCOB,VPAGCOB'" &
            " WHERE CODPAR = 'ERDATOSCOB'"
        Datos.Sql(Sql)

        ' Only the SQL Server form declares the new columns NOT NULL with a default of 0; the
        ' other branch adds plain nullable decimals.
        If SqlServer Then
            Sql2 = "ALTER TABLE COB ADD VIMPCOB DECIMAL NOT NULL DEFAULT 0"
            Sql = Arregla_Sql(Sql2) : Datos.Sql(Sql, "", False)
            Sql2 = "ALTER TABLE COB ADD VGASCOB DECIMAL NOT NULL DEFAULT 0"
            Sql = Arregla_Sql(Sql2) : Datos.Sql(Sql)
            Sql2 = "ALTER TABLE PAG ADD VIMPPAG DECIMAL NOT NULL DEFAULT 0"
            Sql = Arregla_Sql(Sql2) : Datos.Sql(Sql, "", False)
            Sql2 = "ALTER TABLE PAG ADD VGASPAG DECIMAL NOT NULL DEFAULT 0"
            Sql = Arregla_Sql(Sql2) : Datos.Sql(Sql)
        Else
            Sql2 = "ALTER TABLE COB ADD VIMPCOB DECIMAL"
            Sql = Arregla_Sql(Sql2) : Datos.Sql(Sql, "", False)
            Sql2 = "ALTER TABLE COB ADD VGASCOB DECIMAL"
            Sql = Arregla_Sql(Sql2) : Datos.Sql(Sql)
            Sql2 = "ALTER TABLE PAG ADD VIMPPAG DECIMAL"
            Sql = Arregla_Sql(Sql2) : Datos.Sql(Sql, "", False)
            Sql2 = "ALTER TABLE PAG ADD VGASPAG DECIMAL"
            Sql = Arregla_Sql(Sql2) : Datos.Sql(Sql)
        End If

        ' Each of the three blocks tests a company through Empresa or the first two characters of
        ' Glo_EmpDir, and also requires parameter PORTA to be "S". All three write the same PAR
        ' row, so if more than one block matches, the last one run wins. The lists differ only in
        ' price columns: this one omits PV2ART, the next omits PV1ART, and the third keeps both.
        If (Empresa("CELDA") Or Mid(Glo_EmpDir, 1, 2) = "JC") And Par("PORTA") = "S" Then
            Sql = "UPDATE PAR SET VALPAR = 'CODART,EANART,CO1ART,DESART,FAMART,PV1ART,PV3ART,PV4ART,PV5ART,BLQART,AVIART,TE1ART,TE2ART,TARART,DTCLART,ENVART,LOTART,DT1ART,ESTART,DIFART,OF1ART,OF2ART,IOFART,FOFART,LINART'" &
                  " WHERE CODPAR = 'ERDATOSART'"
            Datos.Sql(Sql)
        End If

        If (Empresa("PROFESA") Or Mid(Glo_EmpDir, 1, 2) = "PR") And Par("PORTA") = "S" Then
            Sql = "UPDATE PAR SET VALPAR = 'CODART,EANART,CO1ART,DESART,FAMART,PV2ART,PV3ART,PV4ART,PV5ART,BLQART,AVIART,TE1ART,TE2ART,TARART,DTCLART,ENVART,LOTART,DT1ART,ESTART,DIFART,OF1ART,OF2ART,IOFART,FOFART,LINART'" &
                  " WHERE CODPAR = 'ERDATOSART'"
            Datos.Sql(Sql)
        End If

        If (Empresa("CCH") Or Mid(Glo_EmpDir, 1, 2) = "CC") And Par("PORTA") = "S" Then
            Sql = "UPDATE PAR SET VALPAR = 'CODART,EANART,CO1ART,DESART,FAMART,PV1ART,PV2ART,PV3ART,PV4ART,PV5ART,BLQART,AVIART,TE1ART,TE2ART,TARART,DTCLART,ENVART,LOTART,DT1ART,ESTART,DIFART,OF1ART,OF2ART,IOFART,FOFART,LINART'" &
                  " WHERE CODPAR = 'ERDATOSART'"
            Datos.Sql(Sql, "", False)
        End If

        ' MiVersion changes only here at the end, so the next step computes its target from this
        ' one's result.
        MiVersion = MiV : Sql = "UPDATE VERSION SET VER = '" & MiV & "'" : Datos.Sql(Sql) : Abriendo.Text = "Nueva versión " & MiV & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds three decimal columns, DC1PRO, DP1PRO and DE1PRO, to PRO.
    ''' </summary>
    Public Sub Version_385_386()
        Dim MiV As String, MiNV As Integer : Dim Sql, Sql2 As String
        MiNV = Val(Mid(MiVersion, 3, 3)) + 1 : MiV = Mid(MiVersion, 1, 2) + Format(MiNV, "000")
        Sql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'" : Datos.Sql(Sql)
        Depura("Actualizando versión " & MiVersion & " a " & MiV & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiV & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        Sql2 = "ALTER TABLE PRO ADD DC1PRO DECIMAL"
        Sql = Arregla_Sql(Sql2) : Datos.Sql(Sql, "", False)
        Sql2 = "ALTER TABLE PRO ADD DP1PRO DECIMAL"
        Sql = Arregla_Sql(Sql2) : Datos.Sql(Sql)
        Sql2 = "ALTER TABLE PRO ADD DE1PRO DECIMAL"
        Sql = Arregla_Sql(Sql2) : Datos.Sql(Sql, "", False)

        MiVersion = MiV : Sql = "UPDATE VERSION SET VER = '" & MiV & "'" : Datos.Sql(Sql) : Abriendo.Text = "Nueva versión " & MiV & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Redefines BLQ.DOCBLQ as CHAR(50) NOT NULL and adds the decimal column CANMLDF2 to DF2.
    ''' </summary>
    Public Sub Version_384_385()
        Dim MiV As String, MiNV As Integer : Dim Sql, Sql2 As String
        MiNV = Val(Mid(MiVersion, 3, 3)) + 1 : MiV = Mid(MiVersion, 1, 2) + Format(MiNV, "000")
        Sql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'" : Datos.Sql(Sql)
        Depura("Actualizando versión " & MiVersion & " a " & MiV & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiV & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next


        Sql2 = "ALTER TABLE BLQ ALTER COLUMN DOCBLQ CHAR(50) NOT NULL"
        Sql = Arregla_Sql(Sql2) : Datos.Sql(Sql, "", False)

        Sql2 = "ALTER TABLE DF2 ADD CANMLDF2 DECIMAL"
        Sql = Arregla_Sql(Sql2) : Datos.Sql(Sql)

        MiVersion = MiV : Sql = "UPDATE VERSION SET VER = '" & MiV & "'" : Datos.Sql(Sql, "", False) : Abriendo.Text = "Nueva versión " & MiV & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds a one-character flag column to DES and to DF2.
    ''' </summary>
    Public Sub Version_383_384()
        Dim MiV As String, MiNV As Integer : Dim Sql, Sql2 As String
        MiNV = Val(Mid(MiVersion, 3, 3)) + 1 : MiV = Mid(MiVersion, 1, 2) + Format(MiNV, "000")
        Sql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'" : Datos.Sql(Sql)
        Depura("Actualizando versión " & MiVersion & " a " & MiV & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiV & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        ' Only the SQL Server statements declare 'S' as the default; the other engines get the
        ' column without any default.
        If SqlServer Then
            Sql2 = "ALTER TABLE DES ADD IMPDF2DES CHAR(1) DEFAULT 'S'"
            Sql = Arregla_Sql(Sql2) : Datos.Sql(Sql, "", False)

            Sql2 = "ALTER TABLE DF2 ADD IMPDF2 CHAR(1) DEFAULT 'S'"
            Sql = Arregla_Sql(Sql2) : Datos.Sql(Sql)
        Else
            Sql2 = "ALTER TABLE DES ADD IMPDF2DES CHAR(1)"
            Sql = Arregla_Sql(Sql2) : Datos.Sql(Sql, "", False)

            Sql2 = "ALTER TABLE DF2 ADD IMPDF2 CHAR(1)"
            Sql = Arregla_Sql(Sql2) : Datos.Sql(Sql)
        End If


        MiVersion = MiV : Sql = "UPDATE VERSION SET VER = '" & MiV & "'" : Datos.Sql(Sql, "", False) : Abriendo.Text = "Nueva versión " & MiV & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds a MEMO column to DF1 and to DF2; like the other DDL, each statement is passed through
    ''' Arregla_Sql before it runs.
    ''' </summary>
    Public Sub Version_382_383()
        Dim MiV As String, MiNV As Integer : Dim Sql, Sql2 As String
        MiNV = Val(Mid(MiVersion, 3, 3)) + 1 : MiV = Mid(MiVersion, 1, 2) + Format(MiNV, "000")
        Sql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'" : Datos.Sql(Sql)
        Depura("Actualizando versión " & MiVersion & " a " & MiV & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiV & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        Sql2 = "ALTER TABLE DF1 ADD OBSDF1 MEMO"
        Sql = Arregla_Sql(Sql2) : Datos.Sql(Sql, "", False)

        Sql2 = "ALTER TABLE DF2 ADD OBSDF2 MEMO"
        Sql = Arregla_Sql(Sql2) : Datos.Sql(Sql)

        MiVersion = MiV : Sql = "UPDATE VERSION SET VER = '" & MiV & "'" : Datos.Sql(Sql, "", False) : Abriendo.Text = "Nueva versión " & MiV & " actualizada"
        Application.DoEvents()
    End Sub


    ''' <summary>
    ''' This step makes no schema change; its only work is the SQL Server update of ERDATOSCOB
    ''' below.
    ''' </summary>
    Public Sub Version_381_382()
        Dim MiV As String, MiNV As Integer : Dim Sql As String
        MiNV = Val(Mid(MiVersion, 3, 3)) + 1 : MiV = Mid(MiVersion, 1, 2) + Format(MiNV, "000")
        Sql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'" : Datos.Sql(Sql, "", False)
        Depura("Actualizando versión " & MiVersion & " a " & MiV & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiV & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next


        ' RTRIM strips the padding of the CHAR column before appending, e.g. 'A,B' plus padding
        ' becomes 'A,B,TALCOB'. The NOT LIKE test skips rows that already contain TALCOB, so
        ' running the step again does not append it twice.
        If SqlServer Then
            Sql = "UPDATE PAR SET VALPAR = RTRIM(VALPAR) + ',TALCOB' WHERE CODPAR = 'ERDATOSCOB' AND NOT (VALPAR LIKE '%TALCOB%')"
            Datos.Sql(Sql, "", False)
        End If

        MiVersion = MiV : Sql = "UPDATE VERSION SET VER = '" & MiV & "'" : Datos.Sql(Sql, "", False) : Abriendo.Text = "Nueva versión " & MiV & " actualizada"
        Application.DoEvents()
    End Sub

    Public Sub Version_380_381()
        Dim MiV As String, MiNV As Integer : Dim Sql, Sql2 As String
        MiNV = Val(Mid(MiVersion, 3, 3)) + 1 : MiV = Mid(MiVersion, 1, 2) + Format(MiNV, "000")
        Sql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'" : Datos.Sql(Sql)
        Depura("Actualizando versión " & MiVersion & " a " & MiV & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiV & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next


        ' Adds the decimal column IMHORCPC to CPC.
        Sql2 = "ALTER TABLE CPC ADD IMHORCPC DECIMAL"
        Sql = Arregla_Sql(Sql2) : Datos.Sql(Sql, "", False)

        MiVersion = MiV : Sql = "UPDATE VERSION SET VER = '" & MiV & "'" : Datos.Sql(Sql) : Abriendo.Text = "Nueva versión " & MiV & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Creates table MODPRM and then gives it a unique key on CODMODPRM.
    ''' </summary>
    Public Sub Version_379_380()
        Dim MiV As String, MiNV As Integer : Dim Sql, Sql2 As String
        MiNV = Val(Mid(MiVersion, 3, 3)) + 1 : MiV = Mid(MiVersion, 1, 2) + Format(MiNV, "000")
        Sql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'" : Datos.Sql(Sql)
        Depura("Actualizando versión " & MiVersion & " a " & MiV & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiV & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next


        ' Every column except DESMODPRM and TXTMODPRM is NOT NULL, so inserts into MODPRM must
        ' supply all of them.
        Sql2 = "CREATE TABLE MODPRM ( CODMODPRM INTEGER NOT NULL , " &
                " USUMODPRM CHAR(10) NOT NULL , " &
                " PROMODPRM INTEGER NOT NULL , " &
                " ARTMODPRM VARCHAR(15) NOT NULL , " &
                " DESMODPRM VARCHAR(65) , " &
                " TXTMODPRM VARCHAR(65) , " &
                " FECMODPRM DATE NOT NULL , " &
                " PREMODPRM DECIMAL NOT NULL , " &
                " DT1MODPRM DECIMAL NOT NULL , " &
                " DT2MODPRM DECIMAL NOT NULL , " &
                " DT3MODPRM DECIMAL NOT NULL )  " : Sql = Arregla_Sql(Sql2) : Datos.Sql(Sql, "", False)

        ' Both branches key MODPRM on CODMODPRM: SQL Server gets a clustered primary key
        ' constraint, other engines a unique index of the same name.
        If SqlServer Then
            Sql = "ALTER TABLE [MODPRM] WITH NOCHECK ADD CONSTRAINT [I_MODPRM] PRIMARY KEY CLUSTERED ([CODMODPRM]) ON [PRIMARY]" : Datos.Sql(Sql, "", False)
        Else
            Sql = "CREATE UNIQUE INDEX [I_MODPRM] ON [MODPRM]([CODMODPRM])" : Datos.Sql(Sql, "", False)
        End If

        MiVersion = MiV : Sql = "UPDATE VERSION SET VER = '" & MiV & "'" : Datos.Sql(Sql, "", False) : Abriendo.Text = "Nueva versión " & MiV & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds a VARCHAR(20) column UBIHINM to HINM.
    ''' </summary>
    Public Sub Version_378_379()
        Dim MiV As String, MiNV As Integer : Dim Sql, Sql2 As String
        MiNV = Val(Mid(MiVersion, 3, 3)) + 1 : MiV = Mid(MiVersion, 1, 2) + Format(MiNV, "000")
        Sql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'" : Datos.Sql(Sql)
        Depura("Actualizando versión " & MiVersion & " a " & MiV & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiV & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next


        Sql2 = "ALTER TABLE HINM ADD UBIHINM VARCHAR(20)"
        Sql = Arregla_Sql(Sql2) : Datos.Sql(Sql, "", False)

        MiVersion = MiV : Sql = "UPDATE VERSION SET VER = '" & MiV & "'" : Datos.Sql(Sql, "", False) : Abriendo.Text = "Nueva versión " & MiV & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Splits parameter VTO into VTOCLI and VTOPRO, then widens the PAI columns of six tables to
    ''' VARCHAR(50).
    ''' </summary>
    Public Sub Version_377_378()
        Dim MiV As String, MiNV As Integer : Dim Sql, Sql2 As String : Dim Ds As DataSet
        MiNV = Val(Mid(MiVersion, 3, 3)) + 1 : MiV = Mid(MiVersion, 1, 2) + Format(MiNV, "000")
        Sql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'" : Datos.Sql(Sql)
        Depura("Actualizando versión " & MiVersion & " a " & MiV & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiV & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next


        ' The rename must run before the SELECT below, which reads the value under its new code
        ' VTOCLI.
        Sql = "UPDATE PAR SET CODPAR = 'VTOCLI', NOMPAR = 'Detalla apuntes/vencimientos en asientos facturas clientes' WHERE CODPAR = 'VTO'"
        Datos.Sql(Sql)
        ' VTOPRO is inserted with 'N' and then overwritten, so after this step both parameters
        ' hold the value VTO had before.
        Sql = "INSERT INTO PAR (CODPAR,USUPAR,VALPAR,NOMPAR) VALUES ('VTOPRO','XTODOS','N','Detalla apuntes/vencimientos en asientos facturas proveedores')"
        Datos.Sql(Sql)
        Sql = "SELECT VALPAR FROM PAR WHERE CODPAR = 'VTOCLI'" : Ds = Datos.Sel(Sql)
        ' If no VTOCLI row exists, Rows(0) throws; with Iniciando7 set, this line is skipped and
        ' VTOPRO keeps 'N'.
        Sql = "UPDATE PAR SET VALPAR = '" & Ds.Tables(0).Rows(0).Item(0) & "' WHERE CODPAR = 'VTOPRO'"
        Datos.Sql(Sql)
        ' The same widening is applied in turn to CLI, DIE, PDCLI, PDDIE, PRO and DIP, each
        ' through Arregla_Sql.
        Sql2 = "ALTER TABLE CLI ALTER COLUMN PAICLI VARCHAR(50)"
        Sql = Arregla_Sql(Sql2) : Datos.Sql(Sql)

        Sql2 = "ALTER TABLE DIE ALTER COLUMN PAIDIE VARCHAR(50)"
        Sql = Arregla_Sql(Sql2) : Datos.Sql(Sql)

        Sql2 = "ALTER TABLE PDCLI ALTER COLUMN PAIPDCLI VARCHAR(50)"
        Sql = Arregla_Sql(Sql2) : Datos.Sql(Sql)

        Sql2 = "ALTER TABLE PDDIE ALTER COLUMN PAIPDDIE VARCHAR(50)"
        Sql = Arregla_Sql(Sql2) : Datos.Sql(Sql)

        Sql2 = "ALTER TABLE PRO ALTER COLUMN PAIPRO VARCHAR(50)"
        Sql = Arregla_Sql(Sql2) : Datos.Sql(Sql)

        Sql2 = "ALTER TABLE DIP ALTER COLUMN PAIDIP VARCHAR(50)"
        Sql = Arregla_Sql(Sql2) : Datos.Sql(Sql)

        MiVersion = MiV : Sql = "UPDATE VERSION SET VER = '" & MiV & "'" : Datos.Sql(Sql) : Abriendo.Text = "Nueva versión " & MiV & " actualizada"
        Application.DoEvents()
    End Sub


End Class
