' Upgrades the application's database schema one version at a time, from 172 to 177, with one
' procedure for each step. Each step reads the current version from MiVersion and works out the
' next number. It stamps the VERSION table with an X-prefixed copy of the old version, runs its
' ALTER, CREATE and UPDATE statements through Sql, and then writes the new version to both
' MiVersion and VERSION. Because each step starts from MiVersion and also updates it, calling the
' steps in ascending order moves the database forward one version per call. Progress is shown on
' the Abriendo label and logged through Depura.
Imports System.ServiceProcess
Imports System.Net.Mail
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Drawing
Imports System.Drawing.Printing

Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

    ' Version 176 a 177
    Sub Version_176_177()

        Dim NVersion As String
        Dim ContadorAp As Integer

        ' The version is split into a two-character prefix and a three-character counter. For
        ' MiVersion "10176", Mid gives "176", Val gives 176, and ContadorAp becomes 177. If the
        ' counter is not numeric, Val returns 0 and the result is 1.
        ContadorAp = Val(Mid(MiVersion, 3, 3)) + 1
        ' Format pads the counter to at least three digits, so "10176" becomes "10177" and a
        ' counter of 9 becomes "009". A counter of 999 gives "1000", which makes the version six
        ' characters long.
        NVersion = Mid(MiVersion, 1, 2) & Format(ContadorAp, "000")

        ' Marks the stored version as in progress before any schema change. If the procedure stops
        ' before the final update, VERSION keeps the X-prefixed value instead of either plain
        ' version number.
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & NVersion & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") " & "Actualizando versión " & MiVersion & " a " & NVersion & ". Espere..."

        Cursor.Current = Cursors.WaitCursor
        ' Lets the form repaint the label and the wait cursor before the run of SQL statements
        ' keeps the UI thread busy.
        Application.DoEvents()

        ' Añadir codigo update
        ' Que peta si ya existe columna
        If Iniciando7 Then On Error Resume Next

        ' When Iniciando7 is true, a statement that raises an error is skipped and the next one
        ' runs, so the step still reaches the version confirmation even if a column already
        ' exists. When Iniciando7 is false, any raised error leaves the procedure before the new
        ' version is written.
        Sql(Arregla_Sql("ALTER TABLE CLI ADD TXRCLI CHAR(10)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE CLI ADD TXPCLI CHAR(10)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE CLI ADD TXACLI CHAR(10)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE CLI ADD TXFCLI CHAR(10)"), "", False, True)

        Sql(Arregla_Sql("CREATE TABLE TXT ( CODTXT CHAR(10),  TXTTXT MEMO ) "), "", False, True)
        ' The unique index makes CODTXT reject duplicate codes. This statement is sent as written,
        ' with bracketed names and without Arregla_Sql.
        Sql("CREATE UNIQUE INDEX [I_TXT] ON [TXT]([CODTXT])", "", False, True)

        ' Replaces PRICDCTC with the new date column FEFCDCTC. Values in the dropped column are
        ' not carried over.
        Sql(Arregla_Sql("ALTER TABLE CDCTC DROP COLUMN PRICDCTC"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE CDCTC ADD FEFCDCTC DATE"), "", False, True)

        Sql(Arregla_Sql("ALTER TABLE DHO ADD ALBDHO CHAR(1)"), "", False, True)
        ' The new column is NULL in rows that already exist, so this fills every DHO row with 'S'.
        ' There is no WHERE clause.
        Sql("UPDATE DHO SET ALBDHO = 'S'", "", False, True)

        ' Confirmo versión
        MiVersion = NVersion
        ' The new version is written only after every statement of the step has run, which
        ' replaces the X marker set at the start.
        Sql("UPDATE VERSION SET VER = '" & NVersion & "'", "", False, True)

        Abriendo.Text = "Nueva versión " & NVersion & " actualizada"
        Application.DoEvents()

    End Sub

    ' Version 175 a 176
    Sub Version_175_176()

        Dim NVersion As String
        Dim ContadorAp As Integer

        ' Same derivation as in the other steps, so "10175" becomes "10176".
        ContadorAp = Val(Mid(MiVersion, 3, 3)) + 1
        NVersion = Mid(MiVersion, 1, 2) & Format(ContadorAp, "000")

        ' The X-prefixed marker stays in VERSION if this step does not finish.
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & NVersion & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") " & "Actualizando versión " & MiVersion & " a " & NVersion & ". Espere..."

        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        ' Añadir codigo update
        ' Que peta si ya existe columna
        If Iniciando7 Then On Error Resume Next

        ' Every column added in this step starts as NULL in existing rows, and none of them is
        ' filled in here.
        Sql(Arregla_Sql("ALTER TABLE AGC ADD FELAGC DATE"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE AGE ADD FEAAGE DATE"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE AGE ADD FEBAGE DATE"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE PRO ADD CCOPRO CHAR(10)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE ART ADD PACART CHAR(3)"), "", False, True)
        ' DRC, DPC, DAC and DFC each get a CHAR(4) column, one character wider than the PACART
        ' column just added to ART.
        Sql(Arregla_Sql("ALTER TABLE DRC ADD PacDrc CHAR(4)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE DPC ADD PacDpc CHAR(4)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE DAC ADD PacDac CHAR(4)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE DFC ADD PacDfc CHAR(4)"), "", False, True)

        ' Adds five integer columns to DIE, numbered AG2DIE through AG6DIE.
        Sql(Arregla_Sql("ALTER TABLE DIE ADD AG2DIE INT"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE DIE ADD AG3DIE INT"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE DIE ADD AG4DIE INT"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE DIE ADD AG5DIE INT"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE DIE ADD AG6DIE INT"), "", False, True)

        ' Sets CARCFGRAM to 'N' only in the CFGRAM rows whose FICCFGRAM is FA1 through FA6, with
        ' one statement per code. Rows with other codes are left alone, and a code with no
        ' matching row updates nothing.
        Sql("UPDATE CFGRAM SET CARCFGRAM = 'N' WHERE FICCFGRAM = 'FA1'", "", False, True)
        Sql("UPDATE CFGRAM SET CARCFGRAM = 'N' WHERE FICCFGRAM = 'FA2'", "", False, True)
        Sql("UPDATE CFGRAM SET CARCFGRAM = 'N' WHERE FICCFGRAM = 'FA3'", "", False, True)
        Sql("UPDATE CFGRAM SET CARCFGRAM = 'N' WHERE FICCFGRAM = 'FA4'", "", False, True)
        Sql("UPDATE CFGRAM SET CARCFGRAM = 'N' WHERE FICCFGRAM = 'FA5'", "", False, True)
        Sql("UPDATE CFGRAM SET CARCFGRAM = 'N' WHERE FICCFGRAM = 'FA6'", "", False, True)

        ' Confirmo versión
        MiVersion = NVersion
        Sql("UPDATE VERSION SET VER = '" & NVersion & "'", "", False, True)

        Abriendo.Text = "Nueva versión " & NVersion & " actualizada"
        Application.DoEvents()

    End Sub

    ' Version 174 a 175
    ' Cambio imagen articulos a foto
    Sub Version_174_175()

        Dim NVersion As String
        Dim ContadorAp As Integer

        ContadorAp = Val(Mid(MiVersion, 3, 3)) + 1
        NVersion = Mid(MiVersion, 1, 2) & Format(ContadorAp, "000")

        ' Marks the upgrade as in progress before the new article columns are added.
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & NVersion & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") " & "Actualizando versión " & MiVersion & " a " & NVersion & ". Espere..."

        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        ' Añadir codigo update
        ' Que peta si ya existe columna
        If Iniciando7 Then On Error Resume Next

        Sql(Arregla_Sql("ALTER TABLE ART ADD ISNART CHAR(1)"), "", False, True)
        ' The picture column needs an engine-specific binary type: IMAGE on SQL Server and
        ' OLEOBJECT on an Access/Jet database. The choice follows the SqlServer flag.
        If SqlServer Then
            Sql(Arregla_Sql("ALTER TABLE ART ADD IMAART IMAGE"), "", False, True)
        Else
            Sql(Arregla_Sql("ALTER TABLE ART ADD IMAART OLEOBJECT"), "", False, True)
        End If

        ' Confirmo versión
        MiVersion = NVersion
        ' Confirms 175 only after the engine-specific column statement has run.
        Sql("UPDATE VERSION SET VER = '" & NVersion & "'", "", False, True)

        Abriendo.Text = "Nueva versión " & NVersion & " actualizada"
        Application.DoEvents()

    End Sub

    ' Version 173 a 174
    ' Problemas de Multiples con Medidas
    Sub Version_173_174()

        Dim NVersion As String
        Dim ContadorAp As Integer

        ContadorAp = Val(Mid(MiVersion, 3, 3)) + 1
        NVersion = Mid(MiVersion, 1, 2) & Format(ContadorAp, "000")

        ' Marks the upgrade as in progress before MEDART and the CFA columns are rebuilt.
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & NVersion & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") " & "Actualizando versión " & MiVersion & " a " & NVersion & ". Espere..."

        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        ' Añadir codigo update
        ' Que peta si ya existe columna
        If Iniciando7 Then On Error Resume Next

        ' Rebuilds MEDART as CHAR(3) in five steps: copy it into the temporary XXXART, drop
        ' MEDART, re-add it with the new type, copy the values back, then drop XXXART. The order
        ' matters, because dropping XXXART before the copy-back would lose the article measures.
        Sql(Arregla_Sql("ALTER TABLE ART ADD XXXART CHAR(3)"), "", False, True)
        Sql(Arregla_Sql("UPDATE ART SET XXXART = MEDART"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE ART DROP COLUMN MEDART"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE ART ADD MEDART CHAR(3)"), "", False, True)
        Sql(Arregla_Sql("UPDATE ART SET MEDART = XXXART"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE ART DROP COLUMN XXXART"), "", False, True)

        ' CLI and PRO each get a seven-character CPE column, which is NULL in existing rows.
        Sql(Arregla_Sql("ALTER TABLE CLI ADD CPECLI CHAR(7)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE PRO ADD CPEPRO CHAR(7)"), "", False, True)

        ' Drops the eight DO, TI, CD and LI columns of CFA and then re-adds them with new types.
        ' Unlike MEDART above, nothing is copied across, so these columns are NULL in every
        ' existing row afterwards.
        Sql(Arregla_Sql("ALTER TABLE CFA DROP COLUMN DO1CFA"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE CFA DROP COLUMN TI1CFA"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE CFA DROP COLUMN CD1CFA"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE CFA DROP COLUMN LI1CFA"), "", False, True)

        Sql(Arregla_Sql("ALTER TABLE CFA DROP COLUMN DO2CFA"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE CFA DROP COLUMN TI2CFA"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE CFA DROP COLUMN CD2CFA"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE CFA DROP COLUMN LI2CFA"), "", False, True)

        ' Re-creates each pair of groups, 1 and 2, as CHAR(3), CHAR(1), INT and INT, in the same
        ' order they were dropped.
        Sql(Arregla_Sql("ALTER TABLE CFA ADD DO1CFA CHAR(3)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE CFA ADD TI1CFA CHAR(1)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE CFA ADD CD1CFA INT"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE CFA ADD LI1CFA INT"), "", False, True)

        Sql(Arregla_Sql("ALTER TABLE CFA ADD DO2CFA CHAR(3)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE CFA ADD TI2CFA CHAR(1)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE CFA ADD CD2CFA INT"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE CFA ADD LI2CFA INT"), "", False, True)

        ' Confirmo versión
        MiVersion = NVersion
        Sql("UPDATE VERSION SET VER = '" & NVersion & "'", "", False, True)

        Abriendo.Text = "Nueva versión " & NVersion & " actualizada"
        Application.DoEvents()

    End Sub

    ' Version 172 a 173
    ' Referencia en Cliente.
    Sub Version_172_173()

        Dim NVersion As String
        Dim ContadorAp As Integer

        ContadorAp = Val(Mid(MiVersion, 3, 3)) + 1
        NVersion = Mid(MiVersion, 1, 2) & Format(ContadorAp, "000")

        ' Marks the upgrade as in progress before the six column rebuilds below.
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & NVersion & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") " & "Actualizando versión " & MiVersion & " a " & NVersion & ". Espere..."

        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        ' Añadir codigo update
        ' Que peta si ya existe columna
        If Iniciando7 Then On Error Resume Next

        Sql(Arregla_Sql("ALTER TABLE CLI ADD BCECLI CHAR(30)"), "", False, True)
        ' Los Nombres en Varchar solo i/o dan
        Sql(Arregla_Sql("ALTER TABLE DIE ADD XXXDIE CHAR(25)"), "", False, True)
        ' Same copy, drop, re-add and copy-back sequence as for MEDART. Here it is applied in turn
        ' to PREDIE, PROCLI, PREDIP, PROPRO, PROETI and PROCPO, and each ends up as CHAR(25).
        Sql(Arregla_Sql("UPDATE DIE SET XXXDIE = PREDIE"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE DIE DROP COLUMN PREDIE"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE DIE ADD PREDIE CHAR(25)"), "", False, True)
        Sql(Arregla_Sql("UPDATE DIE SET PREDIE = XXXDIE"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE DIE DROP COLUMN XXXDIE"), "", False, True)

        Sql(Arregla_Sql("ALTER TABLE CLI ADD XXXCLI CHAR(25)"), "", False, True)
        Sql(Arregla_Sql("UPDATE CLI SET XXXCLI = PROCLI"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE CLI DROP COLUMN PROCLI"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE CLI ADD PROCLI CHAR(25)"), "", False, True)
        Sql(Arregla_Sql("UPDATE CLI SET PROCLI = XXXCLI"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE CLI DROP COLUMN XXXCLI"), "", False, True)

        Sql(Arregla_Sql("ALTER TABLE DIP ADD XXXDIP CHAR(25)"), "", False, True)
        Sql(Arregla_Sql("UPDATE DIP SET XXXDIP = PREDIP"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE DIP DROP COLUMN PREDIP"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE DIP ADD PREDIP CHAR(25)"), "", False, True)
        Sql(Arregla_Sql("UPDATE DIP SET PREDIP = XXXDIP"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE DIP DROP COLUMN XXXDIP"), "", False, True)

        Sql(Arregla_Sql("ALTER TABLE PRO ADD XXXPRO CHAR(25)"), "", False, True)
        Sql(Arregla_Sql("UPDATE PRO SET XXXPRO = PROPRO"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE PRO DROP COLUMN PROPRO"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE PRO ADD PROPRO CHAR(25)"), "", False, True)
        Sql(Arregla_Sql("UPDATE PRO SET PROPRO = XXXPRO"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE PRO DROP COLUMN XXXPRO"), "", False, True)

        ' ETI and CPO use a temporary name with four X characters instead of three, but the
        ' sequence is otherwise the same. The temporary name must not clash with an existing
        ' column, or the copy goes into the wrong place.
        Sql(Arregla_Sql("ALTER TABLE ETI ADD XXXXETI CHAR(25)"), "", False, True)
        Sql(Arregla_Sql("UPDATE ETI SET XXXXETI = PROETI"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE ETI DROP COLUMN PROETI"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE ETI ADD PROETI CHAR(25)"), "", False, True)
        Sql(Arregla_Sql("UPDATE ETI SET PROETI = XXXXETI"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE ETI DROP COLUMN XXXXETI"), "", False, True)

        Sql(Arregla_Sql("ALTER TABLE CPO ADD XXXXCPO CHAR(25)"), "", False, True)
        Sql(Arregla_Sql("UPDATE CPO SET XXXXCPO = PROCPO"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE CPO DROP COLUMN PROCPO"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE CPO ADD PROCPO CHAR(25)"), "", False, True)
        Sql(Arregla_Sql("UPDATE CPO SET PROCPO = XXXXCPO"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE CPO DROP COLUMN XXXXCPO"), "", False, True)

        ' Confirmo versión
        MiVersion = NVersion
        ' Written only after all six rebuilds have run. Until then the X-prefixed value remains in
        ' VERSION.
        Sql("UPDATE VERSION SET VER = '" & NVersion & "'", "", False, True)

        Abriendo.Text = "Nueva versión " & NVersion & " actualizada"
        Application.DoEvents()

    End Sub


End Class
