' Upgrades the database schema and reference data one version step at a time, as partial code of
' the FR_INICIO form. Each Version_ routine follows the same frame. It derives the next number
' from the shared MiVersion, stamps VERSION with an X-prefixed copy of the current number and
' shows progress on the Abriendo label. It then runs its own ALTER, CREATE and UPDATE statements
' through Sql, often after Arregla_Sql, and writes the new number to both VERSION and MiVersion.
' Because each target is computed from MiVersion rather than fixed by the routine, the routines
' must run in ascending order, each after the previous one has advanced MiVersion. SqlServer
' selects dialect-specific statements or limits a step to one kind of database, and Iniciando7
' decides whether statement errors are skipped.
Imports System.ServiceProcess
Imports System.Management
Imports System.Data.SqlClient
Imports System.Security.Cryptography
Imports System.Drawing.Printing
Imports Gma.QrCodeNet.Encoding
Imports System.Windows.Forms
Imports Gma.QrCodeNet
Imports System.Drawing.Bitmap
Imports System.Math
Imports System.Security.Cryptography.X509Certificates
Imports System.Net.Security
Imports System.Net.Mail
Imports System.Drawing.Drawing2D
Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

#Region " Código generado por el Diseñador de Windows Forms "
#End Region
    ''' <summary>
    ''' Adds the one-character DecCas column to FAUCAS, with errors skipped whatever Iniciando7
    ''' holds, so an error from the ALTER, such as one for a column already present, does not stop
    ''' the step.
    ''' </summary>
    Public Sub Version_95_96()
        ' Genérica
        Dim MiVerNew As String
        Dim Aux3 As Integer

        ' Mid takes characters 3 to 5 as the step number, and the first two characters are kept.
        ' For MiVersion "01095", Aux3 becomes 96 and MiVerNew "01096". Format pads back to three
        ' digits, so "01099" yields "01100". From step 999 the result has four digits and the
        ' string grows by one character.
        Aux3 = Val(Mid(MiVersion, 3, 3)) + 1
        MiVerNew = Mid(MiVersion, 1, 2) & Format(Aux3, "000")
        ' Until the final UPDATE, VERSION holds the old number prefixed with X, so a run that
        ' stops between here and the end leaves a value that matches neither the old nor the new
        ' version.
        Sql("UPDATE VERSION SET VER = '" & "X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & MiVerNew & "(" & Glo_Catalogo & ")", False)
        Me.Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiVerNew & ". Espere..."
        ' The wait cursor and DoEvents let the label change paint before the form's thread is busy
        ' with the statements that follow.
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        ' Actualización de versión
        If Iniciando7 Then On Error Resume Next
        ' Set unconditionally, so an error raised by the ALTER is skipped even when Iniciando7 is
        ' False.
        On Error Resume Next
        Sql("ALTER TABLE FAUCAS ADD DecCas CHAR(1)", "", False, True)
        ' On Error GoTo 0 turns off error skipping for the rest of the routine, including skipping
        ' set by the Iniciando7 line, so an error from the final VERSION update is raised.
        On Error GoTo 0
        ' FIN Actualización de versión
        ' Genérico
        MiVersion = MiVerNew
        ' Written only after the changes, this replaces the X-marked value; MiVersion was advanced
        ' first so the next routine in the chain starts from the new number.
        Sql("UPDATE VERSION SET VER = '" & MiVerNew & "'", "", False, True)
        Me.Abriendo.Text = "Nueva versión " & MiVerNew & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Retypes numeric columns in ETX, ART, CES, ARA, DAP, DES, DIE and DMO to DECIMAL and rebuilds
    ''' the DCP and DPD tables, all only when SqlServer is False; on SQL Server only the version
    ''' number moves.
    ''' </summary>
    Public Sub Version_94_95()
        ' Genérica
        Dim TxtSql As String
        Dim MiVerNew As String
        Dim Aux3 As Integer

        Aux3 = Val(Mid(MiVersion, 3, 3)) + 1
        MiVerNew = Mid(MiVersion, 1, 2) & Format(Aux3, "000")
        Sql("UPDATE VERSION SET VER = '" & "X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & MiVerNew & "(" & Glo_Catalogo & ")", False)
        Me.Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiVerNew & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        ' Actualización de versión
        If Iniciando7 Then On Error Resume Next
        If Not SqlServer Then
            ' Dropping a column and re-adding it as DECIMAL would discard its stored values. Each
            ' drop/add pair in this block passes the values through a temporary X column.
            TxtSql = "ALTER TABLE ETX ADD CANETXX DECIMAL"
            ' ADD must come before the copy, and the original is dropped only after its values sit
            ' in CANETXX. The values live only there until the copy back, so these six statements
            ' must keep this order; the last DROP frees the temporary name.
            Sql(Arregla_Sql(TxtSql), "", False, True)
            Sql("UPDATE ETX SET CANETXX = CANETX", "", False, True)
            TxtSql = "ALTER TABLE ETX DROP COLUMN CANETX"
            Sql(Arregla_Sql(TxtSql), "", False, True)
            TxtSql = "ALTER TABLE ETX ADD CANETX DECIMAL"
            Sql(Arregla_Sql(TxtSql), "", False, True)
            Sql("UPDATE ETX SET CANETX = CANETXX", "", False, True)
            TxtSql = "ALTER TABLE ETX DROP COLUMN CANETXX"
            Sql(Arregla_Sql(TxtSql), "", False, True)

            ' DROP TABLE removes DCP together with any rows it held; the table comes back empty,
            ' and its unique index rejects a second row with the same ARTDCP, CLIDCP and DIEDCP.
            Sql("DROP TABLE DCP", "", False, True)
            TxtSql = "CREATE TABLE DCP ( ARTDCP CHAR(15),  CLIDCP DECIMAL,  DIEDCP DECIMAL,  NETDCP DECIMAL,  DT1DCP DECIMAL,  DT2DCP DECIMAL,  DT3DCP DECIMAL )  "
            Sql(Arregla_Sql(TxtSql), "", False, True)
            Sql("CREATE UNIQUE INDEX [I_DCP] ON [DCP]([ARTDCP],[CLIDCP],[DIEDCP])", "", False, True)
            ' TRADCP is added after the index exists, so it is not part of the unique key.
            TxtSql = "ALTER TABLE DCP ADD TRADCP DECIMAL"
            Sql(Arregla_Sql(TxtSql), "", False, True)

            ' DPD is rebuilt empty the same way, keyed uniquely on DOCDPD, TIPDPD, NUMDPD and
            ' LINDPD; CANDPD and TOTDPD are added afterwards and stay outside the key.
            Sql("DROP TABLE DPD", "", False, True)
            TxtSql = "CREATE TABLE DPD ( DOCDPD CHAR(3),  TIPDPD CHAR(1),  NUMDPD DECIMAL,  LINDPD DECIMAL,  OPEDPD DECIMAL,  ARTDPD CHAR(15),  IMPDPD DECIMAL )  "
            Sql(Arregla_Sql(TxtSql), "", False, True)
            Sql("CREATE UNIQUE INDEX [I_DPD] ON [DPD]([DOCDPD],[TIPDPD],[NUMDPD],[LINDPD])", "", False, True)

            TxtSql = "ALTER TABLE DPD ADD CANDPD DECIMAL"
            Sql(Arregla_Sql(TxtSql), "", False, True)
            TxtSql = "ALTER TABLE DPD ADD TOTDPD DECIMAL"
            Sql(Arregla_Sql(TxtSql), "", False, True)

            ' GARART follows the same copy-out, drop, re-add, copy-back sequence as CANETX, with
            ' its values held only in GARARTX between the DROP and the copy back.
            TxtSql = "ALTER TABLE ART ADD GARARTX DECIMAL"
            Sql(Arregla_Sql(TxtSql), "", False, True)
            Sql("UPDATE ART SET GARARTX = GARART", "", False, True)
            TxtSql = "ALTER TABLE ART DROP COLUMN GARART"
            Sql(Arregla_Sql(TxtSql), "", False, True)
            TxtSql = "ALTER TABLE ART ADD GARART DECIMAL"
            Sql(Arregla_Sql(TxtSql), "", False, True)
            Sql("UPDATE ART SET GARART = GARARTX", "", False, True)
            TxtSql = "ALTER TABLE ART DROP COLUMN GARARTX"
            Sql(Arregla_Sql(TxtSql), "", False, True)

            ' TOICES in CES is converted with the same six-statement sequence.
            TxtSql = "ALTER TABLE CES ADD TOICESX DECIMAL"
            Sql(Arregla_Sql(TxtSql), "", False, True)
            Sql("UPDATE CES SET TOICESX = TOICES", "", False, True)
            TxtSql = "ALTER TABLE CES DROP COLUMN TOICES"
            Sql(Arregla_Sql(TxtSql), "", False, True)
            TxtSql = "ALTER TABLE CES ADD TOICES DECIMAL"
            Sql(Arregla_Sql(TxtSql), "", False, True)
            Sql("UPDATE CES SET TOICES = TOICESX", "", False, True)
            TxtSql = "ALTER TABLE CES DROP COLUMN TOICESX"
            Sql(Arregla_Sql(TxtSql), "", False, True)

            ' The four ARA columns are converted one after another, each with its own X column
            ' dropped before the next starts, so at most one temporary column exists at a time.
            TxtSql = "ALTER TABLE ARA ADD PESARAX DECIMAL"
            Sql(Arregla_Sql(TxtSql), "", False, True)
            Sql("UPDATE ARA SET PESARAX = PESARA", "", False, True)
            TxtSql = "ALTER TABLE ARA DROP COLUMN PESARA"
            Sql(Arregla_Sql(TxtSql), "", False, True)
            TxtSql = "ALTER TABLE ARA ADD PESARA DECIMAL"
            Sql(Arregla_Sql(TxtSql), "", False, True)
            Sql("UPDATE ARA SET PESARA = PESARAX", "", False, True)
            TxtSql = "ALTER TABLE ARA DROP COLUMN PESARAX"
            Sql(Arregla_Sql(TxtSql), "", False, True)
            TxtSql = "ALTER TABLE ARA ADD PEIARAX DECIMAL"
            Sql(Arregla_Sql(TxtSql), "", False, True)
            Sql("UPDATE ARA SET PEIARAX = PEIARA", "", False, True)
            TxtSql = "ALTER TABLE ARA DROP COLUMN PEIARA"
            Sql(Arregla_Sql(TxtSql), "", False, True)
            TxtSql = "ALTER TABLE ARA ADD PEIARA DECIMAL"
            Sql(Arregla_Sql(TxtSql), "", False, True)
            Sql("UPDATE ARA SET PEIARA = PEIARAX", "", False, True)
            TxtSql = "ALTER TABLE ARA DROP COLUMN PEIARAX"
            Sql(Arregla_Sql(TxtSql), "", False, True)
            TxtSql = "ALTER TABLE ARA ADD MAXARAX DECIMAL"
            Sql(Arregla_Sql(TxtSql), "", False, True)
            Sql("UPDATE ARA SET MAXARAX = MAXARA", "", False, True)
            TxtSql = "ALTER TABLE ARA DROP COLUMN MAXARA"
            Sql(Arregla_Sql(TxtSql), "", False, True)
            TxtSql = "ALTER TABLE ARA ADD MAXARA DECIMAL"
            Sql(Arregla_Sql(TxtSql), "", False, True)
            Sql("UPDATE ARA SET MAXARA = MAXARAX", "", False, True)
            TxtSql = "ALTER TABLE ARA DROP COLUMN MAXARAX"
            Sql(Arregla_Sql(TxtSql), "", False, True)
            TxtSql = "ALTER TABLE ARA ADD MINARAX DECIMAL"
            Sql(Arregla_Sql(TxtSql), "", False, True)
            Sql("UPDATE ARA SET MINARAX = MINARA", "", False, True)
            TxtSql = "ALTER TABLE ARA DROP COLUMN MINARA"
            Sql(Arregla_Sql(TxtSql), "", False, True)
            TxtSql = "ALTER TABLE ARA ADD MINARA DECIMAL"
            Sql(Arregla_Sql(TxtSql), "", False, True)
            Sql("UPDATE ARA SET MINARA = MINARAX", "", False, True)
            TxtSql = "ALTER TABLE ARA DROP COLUMN MINARAX"
            Sql(Arregla_Sql(TxtSql), "", False, True)

            ' PCODAP and then ICODAP in DAP are converted in turn the same way.
            TxtSql = "ALTER TABLE DAP ADD PCODAPX DECIMAL"
            Sql(Arregla_Sql(TxtSql), "", False, True)
            Sql("UPDATE DAP SET PCODAPX = PCODAP", "", False, True)
            TxtSql = "ALTER TABLE DAP DROP COLUMN PCODAP"
            Sql(Arregla_Sql(TxtSql), "", False, True)
            TxtSql = "ALTER TABLE DAP ADD PCODAP DECIMAL"
            Sql(Arregla_Sql(TxtSql), "", False, True)
            Sql("UPDATE DAP SET PCODAP = PCODAPX", "", False, True)
            TxtSql = "ALTER TABLE DAP DROP COLUMN PCODAPX"
            Sql(Arregla_Sql(TxtSql), "", False, True)
            TxtSql = "ALTER TABLE DAP ADD ICODAPX DECIMAL"
            Sql(Arregla_Sql(TxtSql), "", False, True)
            Sql("UPDATE DAP SET ICODAPX = ICODAP", "", False, True)
            TxtSql = "ALTER TABLE DAP DROP COLUMN ICODAP"
            Sql(Arregla_Sql(TxtSql), "", False, True)
            TxtSql = "ALTER TABLE DAP ADD ICODAP DECIMAL"
            Sql(Arregla_Sql(TxtSql), "", False, True)
            Sql("UPDATE DAP SET ICODAP = ICODAPX", "", False, True)
            TxtSql = "ALTER TABLE DAP DROP COLUMN ICODAPX"
            Sql(Arregla_Sql(TxtSql), "", False, True)

            ' TOTDES in DES uses the same sequence.
            TxtSql = "ALTER TABLE DES ADD TOTDESX DECIMAL"
            Sql(Arregla_Sql(TxtSql), "", False, True)
            Sql("UPDATE DES SET TOTDESX = TOTDES", "", False, True)
            TxtSql = "ALTER TABLE DES DROP COLUMN TOTDES"
            Sql(Arregla_Sql(TxtSql), "", False, True)
            TxtSql = "ALTER TABLE DES ADD TOTDES DECIMAL"
            Sql(Arregla_Sql(TxtSql), "", False, True)
            Sql("UPDATE DES SET TOTDES = TOTDESX", "", False, True)
            TxtSql = "ALTER TABLE DES DROP COLUMN TOTDESX"
            Sql(Arregla_Sql(TxtSql), "", False, True)

            ' IMPDIE in DIE ends as DECIMAL with its values restored before IMPDIEX is dropped.
            TxtSql = "ALTER TABLE DIE ADD IMPDIEX DECIMAL"
            Sql(Arregla_Sql(TxtSql), "", False, True)
            Sql("UPDATE DIE SET IMPDIEX = IMPDIE", "", False, True)
            TxtSql = "ALTER TABLE DIE DROP COLUMN IMPDIE"
            Sql(Arregla_Sql(TxtSql), "", False, True)
            TxtSql = "ALTER TABLE DIE ADD IMPDIE DECIMAL"
            Sql(Arregla_Sql(TxtSql), "", False, True)
            Sql("UPDATE DIE SET IMPDIE = IMPDIEX", "", False, True)
            TxtSql = "ALTER TABLE DIE DROP COLUMN IMPDIEX"
            Sql(Arregla_Sql(TxtSql), "", False, True)

            ' Like the other retyped columns, CANDMO keeps its values by passing them through
            ' the temporary CANDMOX column.
            TxtSql = "ALTER TABLE DMO ADD CANDMOX DECIMAL"
            Sql(Arregla_Sql(TxtSql), "", False, True)
            Sql("UPDATE DMO SET CANDMOX = CANDMO", "", False, True)
            TxtSql = "ALTER TABLE DMO DROP COLUMN CANDMO"
            Sql(Arregla_Sql(TxtSql), "", False, True)
            TxtSql = "ALTER TABLE DMO ADD CANDMO DECIMAL"
            Sql(Arregla_Sql(TxtSql), "", False, True)
            Sql("UPDATE DMO SET CANDMO = CANDMOX", "", False, True)
            TxtSql = "ALTER TABLE DMO DROP COLUMN CANDMOX"
            Sql(Arregla_Sql(TxtSql), "", False, True)
        End If
        ' FIN Actualización de versión
        ' Genérico
        MiVersion = MiVerNew
        Sql("UPDATE VERSION SET VER = '" & MiVerNew & "'", "", False, True)
        Me.Abriendo.Text = "Nueva versión " & MiVerNew & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Cleans ACU and PAR data and adds the DATE columns VTOCO1 and VTOPA1 to CO1 and PA1, on
    ''' either kind of database.
    ''' </summary>
    Public Sub Version_93_94()
        ' Genérica
        Dim TxtSql As String
        Dim MiVerNew As String
        Dim Aux3 As Integer
        Dim ds As DataSet

        Aux3 = Val(Mid(MiVersion, 3, 3)) + 1
        MiVerNew = Mid(MiVersion, 1, 2) & Format(Aux3, "000")
        Sql("UPDATE VERSION SET VER = '" & "X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & MiVerNew & "(" & Glo_Catalogo & ")", False)
        Me.Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiVerNew & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        ' Actualización de versión
        If Iniciando7 Then On Error Resume Next

        ' N1
        Sql("DELETE FROM ACU WHERE DRNACU >= 56 AND DRNACU <= 79", "", False, True)
        ' The DELETE above clears DRNACU 56 through 79, bounds included. This lookup then checks
        ' for a DRNACU 999 row so the INSERT adds it only when absent, and a rerun of the step
        ' does not duplicate it.
        ds = Sel("SELECT * FROM ACU WHERE DRNACU = 999", "", "", False, False, "", "", False)
        ' Zero rows in the first table of the result means the 999 entry is missing.
        If ds.Tables(0).Rows.Count = 0 Then
            Sql("INSERT INTO ACU (NUMACU,DESACU,DRNACU) VALUES (0,'SERIE-CAC-T',999)", "", False, True)
        End If
        ' Three passes give every PAR row with a NULL, empty or single-space USUPAR the value
        ' XTODOS, the same value Version_92_93 wrote to all rows present when the column was
        ' added.
        Sql("UPDATE PAR SET USUPAR = 'XTODOS' WHERE (USUPAR IS NULL) ", "", False, True)
        Sql("UPDATE PAR SET USUPAR = 'XTODOS' WHERE (USUPAR = '') ", "", False, True)
        Sql("UPDATE PAR SET USUPAR = 'XTODOS' WHERE (USUPAR = ' ') ", "", False, True)
        ' FIN N1
        TxtSql = "ALTER TABLE CO1 ADD VTOCO1 DATE"
        ' Plain ADDs with no copy step, so no value is written to these columns for existing rows.
        Sql(Arregla_Sql(TxtSql), "", False, True)
        TxtSql = "ALTER TABLE PA1 ADD VTOPA1 DATE"
        Sql(Arregla_Sql(TxtSql), "", False, True)
        ' FIN Actualización de versión
        ' Genérico
        MiVersion = MiVerNew
        Sql("UPDATE VERSION SET VER = '" & MiVerNew & "'", "", False, True)
        Me.Abriendo.Text = "Nueva versión " & MiVerNew & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Adds USUPAR to PAR and rebuilds the unique index I_PAR on USUPAR and CODPAR.
    ''' </summary>
    Public Sub Version_92_93()
        ' Genérica
        Dim TxtSql As String
        Dim MiVerNew As String
        Dim Aux3 As Integer

        Aux3 = Val(Mid(MiVersion, 3, 3)) + 1
        MiVerNew = Mid(MiVersion, 1, 2) & Format(Aux3, "000")
        Sql("UPDATE VERSION SET VER = '" & "X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & MiVerNew & "(" & Glo_Catalogo & ")", False)
        Me.Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiVerNew & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        ' Actualización de versión
        If Iniciando7 Then On Error Resume Next
        ' Errors are skipped regardless of Iniciando7 so that an error from dropping I_PAR, such
        ' as when the index is missing, does not stop the step. After the On Error GoTo 0 below,
        ' errors reaching the remaining statements are raised even when Iniciando7 is True.
        On Error Resume Next
        ' SQL Server takes the table.index form of DROP INDEX; the other branch uses the index ON
        ' table form.
        If SqlServer Then
            TxtSql = "DROP INDEX PAR.[I_PAR]"
        Else
            TxtSql = "DROP INDEX I_PAR ON PAR"
        End If
        Sql(Arregla_Sql(TxtSql), "", False, True)
        On Error GoTo 0
        'N1
        TxtSql = "ALTER TABLE PAR ADD USUPAR CHAR(10)"
        Sql(Arregla_Sql(TxtSql), "", False, True)
        ' Every existing row gets the same XTODOS value, so the new unique key accepts them only
        ' while CODPAR is already distinct across PAR; the column must be filled before the index
        ' is created.
        TxtSql = "UPDATE PAR SET USUPAR = 'XTODOS'"
        Sql(Arregla_Sql(TxtSql), "", False, True)
        Sql("CREATE UNIQUE INDEX [I_PAR] ON [PAR]([USUPAR],[CODPAR])", "", False, True)
        ' FIN N1
        ' FIN Actualización de versión
        ' Genérico
        MiVersion = MiVerNew
        Sql("UPDATE VERSION SET VER = '" & MiVerNew & "'", "", False, True)
        Me.Abriendo.Text = "Nueva versión " & MiVerNew & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Adds the ten-character USUETX column to ETX; no value is written to existing rows.
    ''' </summary>
    Public Sub Version_91_92()
        ' Genérica
        Dim TxtSql As String
        Dim MiVerNew As String
        Dim Aux3 As Integer

        Aux3 = Val(Mid(MiVersion, 3, 3)) + 1
        MiVerNew = Mid(MiVersion, 1, 2) & Format(Aux3, "000")
        Sql("UPDATE VERSION SET VER = '" & "X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & MiVerNew & "(" & Glo_Catalogo & ")", False)
        Me.Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiVerNew & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        ' Actualización de versión
        If Iniciando7 Then On Error Resume Next
        'N2
        TxtSql = "ALTER TABLE ETX ADD USUETX CHAR(10)"
        Sql(Arregla_Sql(TxtSql), "", False, True)
        ' FIN Actualización de versión
        ' Genérico
        MiVersion = MiVerNew
        Sql("UPDATE VERSION SET VER = '" & MiVerNew & "'", "", False, True)
        Me.Abriendo.Text = "Nueva versión " & MiVerNew & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' On SQL Server only, rewrites the CARCFGRAM flag in CFGRAM; elsewhere only the version number
    ''' changes.
    ''' </summary>
    Public Sub Version_90_91()
        ' Genérica
        Dim MiVerNew As String
        Dim Aux3 As Integer

        Aux3 = Val(Mid(MiVersion, 3, 3)) + 1
        MiVerNew = Mid(MiVersion, 1, 2) & Format(Aux3, "000")
        Sql("UPDATE VERSION SET VER = '" & "X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & MiVerNew & "(" & Glo_Catalogo & ")", False)
        Me.Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiVerNew & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        ' Actualización de versión
        If Iniciando7 Then On Error Resume Next
        'N1
        If SqlServer Then
            ' Resetting every row to N first means that, after the next statement, S remains only
            ' on ADMIN rows whose FICCFGRAM is one of the 25 listed codes. For example, an ADMIN
            ' row with FICCFGRAM 'ART' ends as N, as does any row of another user.
            Sql("UPDATE CFGRAM SET CARCFGRAM = 'N'", "", False, True)
            Sql("UPDATE CFGRAM SET CARCFGRAM = 'S' WHERE USUCFGRAM = 'ADMIN' AND (FICCFGRAM = 'AGE' OR FICCFGRAM = 'ALM' OR FICCFGRAM = 'BCO' OR FICCFGRAM = 'CAD' OR FICCFGRAM = 'CLA' OR FICCFGRAM = 'CLR' OR FICCFGRAM = 'CPT' OR FICCFGRAM = 'DEL' OR FICCFGRAM = 'ENV' OR FICCFGRAM = 'FA1' OR FICCFGRAM = 'FA2' OR FICCFGRAM = 'FA3' OR FICCFGRAM = 'FA4' OR FICCFGRAM = 'FA5' OR FICCFGRAM = 'FA6' OR FICCFGRAM = 'FAM' OR FICCFGRAM = 'FPA' OR FICCFGRAM = 'MON' OR FICCFGRAM = 'OPE' OR FICCFGRAM = 'RUT' OR FICCFGRAM = 'SEC' OR FICCFGRAM = 'SUB' OR FICCFGRAM = 'USU' OR FICCFGRAM = 'TAL' OR FICCFGRAM = 'ZON' )", "", False, True)
        End If
        ' FIN Actualización de versión
        ' Genérico
        MiVersion = MiVerNew
        Sql("UPDATE VERSION SET VER = '" & MiVerNew & "'", "", False, True)
        Me.Abriendo.Text = "Nueva versión " & MiVerNew & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Creates TC3 with a unique index on DAGTC3, HAGTC3 and DTOTC3. COMTC3 is outside the key, so
    ''' two rows may not share those three values even when COMTC3 differs.
    ''' </summary>
    Public Sub Version_89_90()
        ' Genérica
        Dim TxtSql As String
        Dim MiVerNew As String
        Dim Aux3 As Integer

        Aux3 = Val(Mid(MiVersion, 3, 3)) + 1
        MiVerNew = Mid(MiVersion, 1, 2) & Format(Aux3, "000")
        Sql("UPDATE VERSION SET VER = '" & "X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & MiVerNew & "(" & Glo_Catalogo & ")", False)
        Me.Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiVerNew & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        ' Actualización de versión
        If Iniciando7 Then On Error Resume Next
        ' N1
        TxtSql = "CREATE TABLE TC3 ( DAGTC3 DECIMAL,  HAGTC3 DECIMAL,  DTOTC3 DECIMAL,  COMTC3 DECIMAL )  "
        Sql(Arregla_Sql(TxtSql), "", False, True)
        Sql("CREATE UNIQUE INDEX [I_TC3] ON [TC3]([DAGTC3],[HAGTC3],[DTOTC3])", "", False, True)
        ' FIN Actualización de versión
        ' Genérico
        MiVersion = MiVerNew
        Sql("UPDATE VERSION SET VER = '" & MiVerNew & "'", "", False, True)
        Me.Abriendo.Text = "Nueva versión " & MiVerNew & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Rebuilds CLACFGPRE in CFGPRE as CHAR(200), keeping its values, and restores the unique index
    ''' I_CFGPRE on USUCFGPRE and CLACFGPRE.
    ''' </summary>
    Public Sub Version_88_89()
        ' Genérica
        Dim TxtSql As String
        Dim MiVerNew As String
        Dim Aux3 As Integer

        Aux3 = Val(Mid(MiVersion, 3, 3)) + 1
        MiVerNew = Mid(MiVersion, 1, 2) & Format(Aux3, "000")
        Sql("UPDATE VERSION SET VER = '" & "X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & MiVerNew & "(" & Glo_Catalogo & ")", False)
        Me.Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiVerNew & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        ' Actualización de versión
        If Iniciando7 Then On Error Resume Next
        ' N1
        If SqlServer Then
            TxtSql = "DROP INDEX CFGPRE.[I_CFGPRE]"
        Else
            TxtSql = "DROP INDEX I_CFGPRE ON CFGPRE"
        End If
        Sql(Arregla_Sql(TxtSql), "", False, True)

        ' Here the temporary column is prefixed with X rather than suffixed; the values live only
        ' in XCLACFGPRE between the DROP and the copy back.
        TxtSql = "ALTER TABLE CFGPRE ADD XCLACFGPRE CHAR(200)"
        Sql(Arregla_Sql(TxtSql), "", False, True)
        TxtSql = "UPDATE CFGPRE SET XCLACFGPRE = CLACFGPRE"
        Sql(Arregla_Sql(TxtSql), "", False, True)
        TxtSql = "ALTER TABLE CFGPRE DROP COLUMN CLACFGPRE"
        Sql(Arregla_Sql(TxtSql), "", False, True)
        TxtSql = "ALTER TABLE CFGPRE ADD CLACFGPRE CHAR(200)"
        Sql(Arregla_Sql(TxtSql), "", False, True)
        TxtSql = "UPDATE CFGPRE SET CLACFGPRE = XCLACFGPRE"
        Sql(Arregla_Sql(TxtSql), "", False, True)

        ' The index is recreated only once CLACFGPRE holds its values again, and before XCLACFGPRE
        ' is removed. With no unconditional On Error in this routine, an error reaching it here,
        ' for example from duplicate USUCFGPRE and CLACFGPRE pairs, is raised unless Iniciando7 is
        ' True.
        Sql("CREATE UNIQUE INDEX [I_CFGPRE] ON [CFGPRE]([USUCFGPRE],[CLACFGPRE])", "", False, True)

        TxtSql = "ALTER TABLE CFGPRE DROP COLUMN XCLACFGPRE"
        Sql(Arregla_Sql(TxtSql), "", False, True)
        ' FIN N1
        ' FIN Actualización de versión
        ' Genérico
        MiVersion = MiVerNew
        ' As in every step, VERSION moves from the X-marked old number to the new one only after
        ' all the changes above have run.
        Sql("UPDATE VERSION SET VER = '" & MiVerNew & "'", "", False, True)
        Me.Abriendo.Text = "Nueva versión " & MiVerNew & " actualizada"
        Application.DoEvents()
    End Sub
End Class
