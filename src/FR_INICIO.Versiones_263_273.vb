' Moves a database schema forward one version step at a time, with each public Sub applying the
' changes for a single increment. Every step takes the same path. It derives the next version
' string from the shared MiVersion and marks the VERSION row with an X prefix. It then reports
' progress on the Abriendo label and through Depura, runs its DDL and parameter statements through
' Datos.Sql, and stores the new version in both MiVersion and the VERSION table. Because each step
' reads MiVersion and leaves it advanced, steps chain when called in ascending order. The
' SqlServer flag picks between SQL Server and other engine syntax, and Iniciando7 decides whether
' failing statements are skipped.
Option Strict Off
Option Explicit On
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports Microsoft.Win32
Imports CrystalDecisions.Windows
Imports System.Drawing.Printing
Imports CrystalDecisions.ReportSource
Imports System.ServiceProcess
Imports System.Threading.Thread
Imports Gma.QrCodeNet.Encoding.Windows.Render
Imports System.Windows.Forms.Keys

Imports System.Windows.Forms
Imports System.Security.Cryptography

Imports MailKit.Net.Pop3
Imports MailKit
Imports MimeKit
Imports System.Management

Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

#Disable Warning BC42105
    ''' <summary>
    ''' Adds one-character ESTC columns to COB, PAG, CO1 and PA1, rewrites three PAR parameters,
    ''' inserts the CONTACYP parameter, then records the next version.
    ''' </summary>
    Public Sub Version_272_273()
#Enable Warning BC42105
        Dim LetraVersion As String
        Dim ierver As Integer
        Dim STRModVersion As String
        ' Characters 3 to 5 of MiVersion hold the number, and the first two are kept as a prefix.
        ' For "ab272", Mid gives "272", Val gives 272, adding one gives 273, and Format pads it to
        ' "273", so LetraVersion is "ab273". A non-numeric middle makes Val return 0, which yields
        ' "001". A value of 999 formats as "1000", which lengthens the string by one character.
        ierver = CInt(Val(Mid(MiVersion, 3, 3)) + 1)
        LetraVersion = Mid(MiVersion, 1, 2) & Strings.Format(ierver, "000")

        ' VERSION is first set to X followed by the old version, and only the closing update
        ' replaces it. If the step stops in between, the stored value keeps the X prefix. This
        ' write runs before any On Error handler is set.
        STRModVersion = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(STRModVersion, "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & LetraVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & LetraVersion & ". Espere..."
        ' The wait cursor and DoEvents let the new label text paint before the blocking SQL calls.
        ' The cursor is not reset anywhere in this method.
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        Dim STRLeySql As String

        ' Failing statements are skipped only while Iniciando7 is true, so a column that already
        ' exists does not halt the step. When Iniciando7 is false, no handler is set here, and any
        ' exception from Datos.Sql leaves the method with VERSION still holding the X-prefixed
        ' value.
        If Iniciando7 Then
            On Error Resume Next
        End If

        ' Each ALTER runs as its own statement so that, under Resume Next, one column already
        ' present does not block the other three.
        STRLeySql = "ALTER TABLE COB ADD ESTCCOB CHAR(1)"
        Datos.Sql(Arregla_Sql(STRLeySql), "", False, True)
        STRLeySql = "ALTER TABLE PAG ADD ESTCPAG CHAR(1)"
        Datos.Sql(Arregla_Sql(STRLeySql), "", False, True)

        STRLeySql = "ALTER TABLE CO1 ADD ESTCCO1 CHAR(1)"
        Datos.Sql(Arregla_Sql(STRLeySql), "", False, True)
        STRLeySql = "ALTER TABLE PA1 ADD ESTCPA1 CHAR(1)"
        Datos.Sql(Arregla_Sql(STRLeySql), "", False, True)

        ' Overwrites the SERVIDOR parameter, which Version_263_264 inserts, with a pipe-separated
        ' value.
        Datos.Sql("UPDATE PAR SET VALPAR = 'SQLSERVER|servidor|empresa|sa|password' WHERE CODPAR = 'SERVIDOR'", "", False, True)
        ' ERDATOSCOB and ERDATOSPAG receive comma-separated column lists of COB and PAG, given in
        ' the same field order for both tables.
        Datos.Sql("UPDATE PAR SET VALPAR = 'DOCCOB,TIPCOB,CDCCOB,NRCCOB,ORDCOB,CLICOB,FECCOB,FEVCOB,HOYCOB,OPECOB,IMPCOB,BDECOB,AGECOB,OBSCOB,JUSCOB,FPACOB,USUCOB,CAJCOB,HORCOB' WHERE CODPAR = 'ERDATOSCOB'", "", False, True)
        Datos.Sql("UPDATE PAR SET VALPAR = 'DOCPAG,TIPPAG,CDPPAG,NRCPAG,ORDPAG,PROPAG,FECPAG,FEVPAG,HOYPAG,OPEPAG,IMPPAG,BDEPAG,AGEPAG,OBSPAG,JUSPAG,FPAPAG,USUPAG,CAJPAG,HORPAG' WHERE CODPAR = 'ERDATOSPAG'", "", False, True)

        ' CONTACYP is created for XTODOS with the value S.
        Datos.Sql("INSERT INTO PAR (CODPAR,USUPAR,VALPAR,NOMPAR) VALUES ('CONTACYP','XTODOS','S','Contabiliza Cobros y Pagos (S/N) (N:contabiliza en la central)')", "", False, True)

        ' MiVersion is advanced before the final write so the next step derives its own target
        ' from this step's result.
        MiVersion = LetraVersion
        STRModVersion = "UPDATE VERSION SET VER = '" & LetraVersion & "'"
        Datos.Sql(STRModVersion, "", False, True)

        Abriendo.Text = "Nueva versión " & LetraVersion & " actualizada"
        Application.DoEvents()
    End Sub
#Disable Warning BC42105
    ''' <summary>
    ''' Creates the AGV table keyed on CODAGV, then records the next version.
    ''' </summary>
    Public Sub Version_271_272()
#Enable Warning BC42105
        Dim LetraVersion As String
        Dim ierver As Integer
        Dim STRModVersion As String
        ierver = CInt(Val(Mid(MiVersion, 3, 3)) + 1)
        LetraVersion = Mid(MiVersion, 1, 2) & Strings.Format(ierver, "000")

        STRModVersion = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(STRModVersion, "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & LetraVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & LetraVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        Dim strLeySql As String
        If Iniciando7 Then
            On Error Resume Next
        End If


        ' The CREATE TABLE text goes through Arregla_Sql, while the key statements below are
        ' passed as written, one form for each engine.
        strLeySql = "CREATE TABLE AGV"
        strLeySql = strLeySql & " ( CODAGV INT NOT NULL, "
        strLeySql = strLeySql & " USUAGV CHAR(10), "
        strLeySql = strLeySql & " AGEAGV INT , "
        strLeySql = strLeySql & " FECAGV DATE , "
        strLeySql = strLeySql & " HORAGV DECIMAL , "
        strLeySql = strLeySql & " CLIAGV INT , "
        strLeySql = strLeySql & " TX1AGV VARCHAR(80) , "
        strLeySql = strLeySql & " TX2AGV VARCHAR(80) ) "
        strLeySql = strLeySql & " "
        Datos.Sql(Arregla_Sql(strLeySql), "", False, True)
        ' On SQL Server the key is a clustered primary key constraint named I_AGV, and elsewhere
        ' it is a unique index with the same name. Version_266_267 relies on the same shared
        ' naming when it drops and rebuilds I_AGC on either engine.
        If SqlServer Then
            strLeySql = "ALTER TABLE [AGV] WITH NOCHECK"
            strLeySql = strLeySql & " ADD CONSTRAINT [I_AGV] PRIMARY KEY CLUSTERED"
            strLeySql = strLeySql & " ([CODAGV]) ON [PRIMARY]"
            Datos.Sql(strLeySql, "", False, True)
        Else
            strLeySql = "CREATE UNIQUE INDEX [I_AGV] ON [AGV]([CODAGV])"
            Datos.Sql(strLeySql, "", False, True)
        End If


        MiVersion = LetraVersion
        STRModVersion = "UPDATE VERSION SET VER = '" & LetraVersion & "'"
        Datos.Sql(STRModVersion, "", False, True)

        Abriendo.Text = "Nueva versión " & LetraVersion & " actualizada"
        Application.DoEvents()
    End Sub
#Disable Warning BC42105
    ''' <summary>
    ''' Widens RE1.LIBRE1 to VARCHAR(50) on SQL Server only; on any other engine this step just
    ''' advances the version.
    ''' </summary>
    Public Sub Version_270_271()
#Enable Warning BC42105
        Dim LetraVersion As String
        Dim ierver As Integer
        Dim STRModVersion As String
        ierver = CInt(Val(Mid(MiVersion, 3, 3)) + 1)
        LetraVersion = Mid(MiVersion, 1, 2) & Strings.Format(ierver, "000")

        STRModVersion = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(STRModVersion, "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & LetraVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & LetraVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        Dim strLeySql As String
        If Iniciando7 Then
            On Error Resume Next
        End If


        If SqlServer Then
            strLeySql = "ALTER TABLE RE1 ALTER COLUMN LIBRE1 VARCHAR(50)"
            Datos.Sql(Arregla_Sql(strLeySql), "", False, True)
        End If


        MiVersion = LetraVersion
        STRModVersion = "UPDATE VERSION SET VER = '" & LetraVersion & "'"
        Datos.Sql(STRModVersion, "", False, True)

        Abriendo.Text = "Nueva versión " & LetraVersion & " actualizada"
        Application.DoEvents()
    End Sub
#Disable Warning BC42105
    ''' <summary>
    ''' Adds the one-character INVUSU column to USU, then records the next version.
    ''' </summary>
    Public Sub Version_269_270()
#Enable Warning BC42105
        Dim LetraVersion As String
        Dim ierver As Integer
        Dim STRModVersion As String
        ierver = CInt(Val(Mid(MiVersion, 3, 3)) + 1)
        LetraVersion = Mid(MiVersion, 1, 2) & Strings.Format(ierver, "000")

        STRModVersion = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(STRModVersion, "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & LetraVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & LetraVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        Dim STRLeySql As String
        If Iniciando7 Then
            On Error Resume Next
        End If

        STRLeySql = "ALTER TABLE USU ADD INVUSU CHAR(1)"
        Datos.Sql(Arregla_Sql(STRLeySql), "", False, True)


        MiVersion = LetraVersion
        STRModVersion = "UPDATE VERSION SET VER = '" & LetraVersion & "'"
        Datos.Sql(STRModVersion, "", False, True)

        Abriendo.Text = "Nueva versión " & LetraVersion & " actualizada"
        Application.DoEvents()
    End Sub



#Disable Warning BC42105
    ''' <summary>
    ''' Creates CFGTRI with a CHAR(15) key and two MEMO columns, then records the next version.
    ''' </summary>
    Public Sub Version_268_269()
#Enable Warning BC42105
        Dim LetraVersion As String
        Dim ierver As Integer
        Dim STRModVersion As String
        ierver = CInt(Val(Mid(MiVersion, 3, 3)) + 1)
        LetraVersion = Mid(MiVersion, 1, 2) & Strings.Format(ierver, "000")

        STRModVersion = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(STRModVersion, "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & LetraVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & LetraVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        Dim STRLeySql As String
        If Iniciando7 Then
            On Error Resume Next
        End If


        STRLeySql = "CREATE TABLE CFGTRI"
        STRLeySql = STRLeySql & " ( CODCFGTRI CHAR(15) NOT NULL, "
        STRLeySql = STRLeySql & " DESCFGTRI MEMO, "
        STRLeySql = STRLeySql & " INSCFGTRI MEMO ) "
        STRLeySql = STRLeySql & " "
        Datos.Sql(Arregla_Sql(STRLeySql), "", False, True)
        ' As with AGV, the key name I_CFGTRI is the same on both engines: a clustered primary key
        ' on SQL Server and a unique index elsewhere.
        If SqlServer Then
            STRLeySql = "ALTER TABLE [CFGTRI] WITH NOCHECK"
            STRLeySql = STRLeySql & " ADD CONSTRAINT [I_CFGTRI] PRIMARY KEY CLUSTERED"
            STRLeySql = STRLeySql & " ([CODCFGTRI]) ON [PRIMARY]"
            Datos.Sql(STRLeySql, "", False, True)
        Else
            STRLeySql = "CREATE UNIQUE INDEX [I_CFGTRI] ON [CFGTRI]([CODCFGTRI])"
            Datos.Sql(STRLeySql, "", False, True)
        End If

        MiVersion = LetraVersion
        STRModVersion = "UPDATE VERSION SET VER = '" & LetraVersion & "'"
        Datos.Sql(STRModVersion, "", False, True)

        Abriendo.Text = "Nueva versión " & LetraVersion & " actualizada"
        Application.DoEvents()
    End Sub

#Disable Warning BC42105
    ''' <summary>
    ''' Adds ISNCFA and an IMACFA binary column to CFA.
    ''' </summary>
    Public Sub Version_267_268()
#Enable Warning BC42105
        Dim LetraVersion As String
        Dim ierver As Integer
        Dim STRModVersion As String
        ierver = CInt(Val(Mid(MiVersion, 3, 3)) + 1)
        LetraVersion = Mid(MiVersion, 1, 2) & Strings.Format(ierver, "000")

        STRModVersion = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(STRModVersion, "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & LetraVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & LetraVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        Dim STRLeySql As String
        If Iniciando7 Then
            On Error Resume Next
        End If

        STRLeySql = "ALTER TABLE CFA ADD ISNCFA CHAR(1)"
        Datos.Sql(Arregla_Sql(STRLeySql), "", False, True)
        ' The column type for IMACFA depends on the engine: IMAGE on SQL Server and OLEOBJECT
        ' elsewhere.
        If SqlServer Then
            STRLeySql = "ALTER TABLE CFA ADD IMACFA IMAGE"
            Datos.Sql(Arregla_Sql(STRLeySql), "", False, True)
        Else
            STRLeySql = "ALTER TABLE CFA ADD IMACFA OLEOBJECT"
            Datos.Sql(Arregla_Sql(STRLeySql), "", False, True)
        End If

        MiVersion = LetraVersion
        STRModVersion = "UPDATE VERSION SET VER = '" & LetraVersion & "'"
        Datos.Sql(STRModVersion, "", False, True)

        Abriendo.Text = "Nueva versión " & LetraVersion & " actualizada"
        Application.DoEvents()
    End Sub

#Disable Warning BC42105
    ''' <summary>
    ''' Adds NRCAGC to AGC and rebuilds the I_AGC key so that it includes NRCAGC as a fifth column.
    ''' </summary>
    Public Sub Version_266_267()
#Enable Warning BC42105
        Dim LetraVersion As String
        Dim ierver As Integer
        Dim STRModVersion As String
        ierver = CInt(Val(Mid(MiVersion, 3, 3)) + 1)
        LetraVersion = Mid(MiVersion, 1, 2) & Strings.Format(ierver, "000")

        STRModVersion = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(STRModVersion, "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & LetraVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & LetraVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        Dim STRLeySql As String
        If Iniciando7 Then
            On Error Resume Next
        End If

        ' The order matters: add the column, fill it, forbid nulls, then swap the key. A NOT NULL
        ' change on a column that still holds nulls would fail, and the key needs NRCAGC to be
        ' non-null.
        STRLeySql = "ALTER TABLE AGC ADD NRCAGC INT"
        Datos.Sql(Arregla_Sql(STRLeySql), "", False, True)
        ' Every existing row gets 1, so the new five-column key holds only if rows are already
        ' distinct on AGEAGC, DOCAGC, TIPAGC and NUMAGC.
        STRLeySql = "UPDATE AGC SET NRCAGC = 01"
        Datos.Sql(Arregla_Sql(STRLeySql), "", False, True)
        STRLeySql = "ALTER TABLE AGC ALTER COLUMN NRCAGC INT NOT NULL"
        Datos.Sql(Arregla_Sql(STRLeySql), "", False, True)
        ' The old key is dropped before it is recreated under the same name. Under Resume Next, if
        ' the drop fails, the create also fails because the name is still in use, and the previous
        ' key stays in place.
        If SqlServer Then
            STRLeySql = "ALTER TABLE AGC DROP CONSTRAINT I_AGC"
            Datos.Sql(Arregla_Sql(STRLeySql), "", False, True)
            STRLeySql = "ALTER TABLE [AGC] WITH NOCHECK ADD"
            STRLeySql = STRLeySql & " CONSTRAINT [I_AGC] PRIMARY KEY CLUSTERED"
            STRLeySql = STRLeySql & " ([AGEAGC],[DOCAGC],[TIPAGC],[NUMAGC],[NRCAGC]) ON [PRIMARY]"
            Datos.Sql(STRLeySql, "", False, True)
        Else
            STRLeySql = "DROP INDEX [I_AGC] ON [AGC]"
            Datos.Sql(Arregla_Sql(STRLeySql), "", False, True)
            STRLeySql = "CREATE UNIQUE INDEX [I_AGC] ON [AGC]([AGEAGC],[DOCAGC],[TIPAGC],[NUMAGC],[NRCAGC])"
            Datos.Sql(STRLeySql, "", False, True)
        End If

        MiVersion = LetraVersion
        STRModVersion = "UPDATE VERSION SET VER = '" & LetraVersion & "'"
        Datos.Sql(STRModVersion, "", False, True)

        Abriendo.Text = "Nueva versión " & LetraVersion & " actualizada"
        Application.DoEvents()
    End Sub


#Disable Warning BC42105
    ''' <summary>
    ''' Makes no schema changes; it only moves the X marker and then the stored version forward by
    ''' one.
    ''' </summary>
    Public Sub Version_265_266()
#Enable Warning BC42105
        Dim LetraVersion As String
        Dim ierver As Integer
        Dim STRModVersion As String
        ierver = CInt(Val(Mid(MiVersion, 3, 3)) + 1)
        LetraVersion = Mid(MiVersion, 1, 2) & Strings.Format(ierver, "000")

        STRModVersion = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(STRModVersion, "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & LetraVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & LetraVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        ' The handler set here covers only the closing version update.
        If Iniciando7 Then
            On Error Resume Next
        End If


        MiVersion = LetraVersion
        STRModVersion = "UPDATE VERSION SET VER = '" & LetraVersion & "'"
        Datos.Sql(STRModVersion, "", False, True)

        Abriendo.Text = "Nueva versión " & LetraVersion & " actualizada"
        Application.DoEvents()
    End Sub
#Disable Warning BC42105
    ''' <summary>
    ''' Removes 26 columns from ARL, each with its own DROP COLUMN passed straight to Datos.Sql
    ''' without Arregla_Sql.
    ''' </summary>
    Public Sub Version_264_265()
#Enable Warning BC42105
        Dim LetraVersion As String
        Dim ierver As Integer
        Dim STRModVersion As String
        ierver = CInt(Val(Mid(MiVersion, 3, 3)) + 1)
        LetraVersion = Mid(MiVersion, 1, 2) & Strings.Format(ierver, "000")

        STRModVersion = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(STRModVersion, "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & LetraVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & LetraVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        Dim STRLeySql As String
        If Iniciando7 Then
            On Error Resume Next
        End If


        ' Separate statements let Resume Next skip a column that is already gone without losing
        ' the remaining drops. When Iniciando7 is false and Datos.Sql raises an error, the later
        ' drops and the version update do not run.
        STRLeySql = "ALTER TABLE ARL DROP COLUMN A01ARL"
        Datos.Sql(STRLeySql, "", False, True)

        STRLeySql = "ALTER TABLE ARL DROP COLUMN A02ARL"
        Datos.Sql(STRLeySql, "", False, True)

        STRLeySql = "ALTER TABLE ARL DROP COLUMN A03ARL"
        Datos.Sql(STRLeySql, "", False, True)

        STRLeySql = "ALTER TABLE ARL DROP COLUMN A04ARL"
        Datos.Sql(STRLeySql, "", False, True)

        STRLeySql = "ALTER TABLE ARL DROP COLUMN CATARL"
        Datos.Sql(STRLeySql, "", False, True)

        STRLeySql = "ALTER TABLE ARL DROP COLUMN DCLARL"
        Datos.Sql(STRLeySql, "", False, True)

        STRLeySql = "ALTER TABLE ARL DROP COLUMN F01ARL"
        Datos.Sql(STRLeySql, "", False, True)

        STRLeySql = "ALTER TABLE ARL DROP COLUMN F02ARL"
        Datos.Sql(STRLeySql, "", False, True)

        STRLeySql = "ALTER TABLE ARL DROP COLUMN F03ARL"
        Datos.Sql(STRLeySql, "", False, True)

        STRLeySql = "ALTER TABLE ARL DROP COLUMN F04ARL"
        Datos.Sql(STRLeySql, "", False, True)

        STRLeySql = "ALTER TABLE ARL DROP COLUMN FEEARL"
        Datos.Sql(STRLeySql, "", False, True)

        STRLeySql = "ALTER TABLE ARL DROP COLUMN FENARL"
        Datos.Sql(STRLeySql, "", False, True)

        STRLeySql = "ALTER TABLE ARL DROP COLUMN G01ARL"
        Datos.Sql(STRLeySql, "", False, True)

        STRLeySql = "ALTER TABLE ARL DROP COLUMN G02ARL"
        Datos.Sql(STRLeySql, "", False, True)

        STRLeySql = "ALTER TABLE ARL DROP COLUMN G03ARL"
        Datos.Sql(STRLeySql, "", False, True)

        STRLeySql = "ALTER TABLE ARL DROP COLUMN G04ARL"
        Datos.Sql(STRLeySql, "", False, True)

        STRLeySql = "ALTER TABLE ARL DROP COLUMN MUEARL"
        Datos.Sql(STRLeySql, "", False, True)

        STRLeySql = "ALTER TABLE ARL DROP COLUMN PRIARL"
        Datos.Sql(STRLeySql, "", False, True)

        STRLeySql = "ALTER TABLE ARL DROP COLUMN T01ARL"
        Datos.Sql(STRLeySql, "", False, True)

        STRLeySql = "ALTER TABLE ARL DROP COLUMN T02ARL"
        Datos.Sql(STRLeySql, "", False, True)

        STRLeySql = "ALTER TABLE ARL DROP COLUMN T03ARL"
        Datos.Sql(STRLeySql, "", False, True)

        STRLeySql = "ALTER TABLE ARL DROP COLUMN T04ARL"
        Datos.Sql(STRLeySql, "", False, True)

        STRLeySql = "ALTER TABLE ARL DROP COLUMN TCAARL"
        Datos.Sql(STRLeySql, "", False, True)

        STRLeySql = "ALTER TABLE ARL DROP COLUMN TPRARL"
        Datos.Sql(STRLeySql, "", False, True)

        STRLeySql = "ALTER TABLE ARL DROP COLUMN TENARL"
        Datos.Sql(STRLeySql, "", False, True)

        STRLeySql = "ALTER TABLE ARL DROP COLUMN TRAARL"
        Datos.Sql(STRLeySql, "", False, True)

        MiVersion = LetraVersion
        STRModVersion = "UPDATE VERSION SET VER = '" & LetraVersion & "'"
        Datos.Sql(STRModVersion, "", False, True)

        Abriendo.Text = "Nueva versión " & LetraVersion & " actualizada"
        Application.DoEvents()
    End Sub
#Disable Warning BC42105
    ''' <summary>
    ''' Adds CAJHUE to HUE and creates the SERVIDOR parameter, then records the next version.
    ''' </summary>
    Public Sub Version_263_264()
#Enable Warning BC42105
        ' On SQL Server a modal notice blocks until it is dismissed, before the version is derived
        ' or the X marker is written.
        If SqlServer Then
            MsgBox("*** AVISO *** Esta actualización conlleva la ampliación de muchos campos de la base de datos" & vbCr & "Espere a que termine y no la interrumpa en ningún caso. Puede tardar bastante tiempo")
        End If

        Dim LetraVersion As String
        Dim ierver As Integer
        Dim STRModVersion As String
        ierver = CInt(Val(Mid(MiVersion, 3, 3)) + 1)
        LetraVersion = Mid(MiVersion, 1, 2) & Strings.Format(ierver, "000")

        STRModVersion = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(STRModVersion, "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & LetraVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & LetraVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        Dim STRLeySql As String
        If Iniciando7 Then
            On Error Resume Next
        End If

        ' CAJHUE is added as a TINYINT, with the text passed through Arregla_Sql like the other
        ' ALTERs.
        STRLeySql = "ALTER TABLE HUE ADD CAJHUE TINYINT"
        Datos.Sql(Arregla_Sql(STRLeySql), "", False, True)
        ' Creates the SERVIDOR parameter for XTODOS; Version_272_273 later replaces its value.
        Datos.Sql("INSERT INTO PAR (CODPAR,USUPAR,VALPAR,NOMPAR) VALUES ('SERVIDOR','XTODOS','SERVIDOR','Servidor Sql para envío-recepción de datos')", "", False, True)

        ' The new version is stored in memory and then in VERSION, clearing the X marker written
        ' at the start of this step.
        MiVersion = LetraVersion
        STRModVersion = "UPDATE VERSION SET VER = '" & LetraVersion & "'"
        Datos.Sql(STRModVersion, "", False, True)

        ' The completion text replaces the progress message, and DoEvents repaints it before
        ' control returns to the caller.
        Abriendo.Text = "Nueva versión " & LetraVersion & " actualizada"
        Application.DoEvents()
    End Sub


End Class
