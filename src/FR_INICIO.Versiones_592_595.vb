' Upgrades the database schema one numbered version at a time, with one method per step that adds
' columns and adjusts data before recording the new version. Every step follows the same sequence.
' It derives the next version string from the shared MiVersion and stores the current version with
' an 'X' prefix in VERSION. It then shows progress on Abriendo and sends each ALTER statement
' through Arregla_Sql and then Sql. Last, it writes the new version to VERSION and to MiVersion.
' No method checks that MiVersion matches the numbers in its own name; each just adds one, so
' calling them in ascending order is what keeps the stored version in step with the schema.
' SqlServer picks between NOT NULL columns with defaults and plain nullable columns, and
' Iniciando7 decides whether errors are skipped.
Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Adds columns to CLA, MODE, CRC, DPC, DPP, CPC, CPP, ART, HCLI and CLI. The CLA,
    ''' MODE.PROMODE, CRC and HCLI columns get engine-specific definitions, and the rest are added
    ''' the same way on both engines.
    ''' </summary>
    Public Sub Version_594_595()
        Dim MiNewVer, Instruccion As String
        Dim NumVer As Integer

        ' Mid takes characters three to five of MiVersion, Val turns them into a number and one is
        ' added. For a value such as "AB594", Mid gives "594" and NumVer becomes 595. Val of text
        ' with no leading digits is 0, so NumVer is then 1.
        NumVer = (Val(Mid(MiVersion, 3, 3)) + 1)
        ' The first two characters are kept, and the number is zero-padded to three digits.
        ' "AB594" becomes "AB595", and a NumVer of 7 would give "AB007".
        MiNewVer = Mid(MiVersion, 1, 2) & Format(NumVer, "000") ' Nueva versión
        ' Deshabilitamos la versión actual y ponemos en la de Abriendo
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        ' By this point the stored version already carries the 'X' prefix. If the method stops
        ' before its final UPDATE, VERSION keeps that marked value instead of either the old or
        ' the new version.
        Depura("Actualizando versión " & MiVersion & " a " & MiNewVer & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNewVer & ". Espere..."
        ' The wait cursor and DoEvents let the label text and cursor repaint before the run of
        ' schema statements keeps the UI thread busy.
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        ' Only when Iniciando7 is set does a runtime error in the rest of the method move on to
        ' the next statement. Otherwise an error leaves the method before MiVersion and VERSION
        ' are advanced.
        If Iniciando7 Then
            ' Pueden no existir los campos
            On Error Resume Next
        End If

        ' On SQL Server each new column is NOT NULL with a DEFAULT, so existing rows get a value
        ' when the column is created. The other branch adds nullable columns.
        If SqlServer Then
            Instruccion = "ALTER TABLE CLA ADD CPAICLA CHAR(2) NOT NULL DEFAULT ''"
            ' Every ALTER statement is passed through Arregla_Sql before it is run, while the
            ' plain UPDATE statements in these methods go straight to Sql.
            Instruccion = Arregla_Sql(Instruccion)
            Sql(Instruccion, "", False, True)
            Instruccion = "ALTER TABLE CLA ADD CPAFCLA CHAR(2) NOT NULL DEFAULT 'ZZ'"
            Instruccion = Arregla_Sql(Instruccion)
            Sql(Instruccion, "", False, True)

            Instruccion = "ALTER TABLE MODE ADD PROMODE INTEGER NOT NULL DEFAULT 0"
            Instruccion = Arregla_Sql(Instruccion)
            Sql(Instruccion, "", False, True)

            Instruccion = "ALTER TABLE CRC ADD TOTCOSCRC DECIMAL NOT NULL DEFAULT 0"
            Instruccion = Arregla_Sql(Instruccion)
            Sql(Instruccion, "", False, True)
            Instruccion = "ALTER TABLE CRC ADD MARGENCRC DECIMAL NOT NULL DEFAULT 0"
            Instruccion = Arregla_Sql(Instruccion)
            Sql(Instruccion, "", False, True)
        Else
            Instruccion = "ALTER TABLE CLA ADD CPAICLA CHAR(2)"
            Instruccion = Arregla_Sql(Instruccion)
            Sql(Instruccion, "", False, True)
            Instruccion = "ALTER TABLE CLA ADD CPAFCLA CHAR(2)"
            Instruccion = Arregla_Sql(Instruccion)
            Sql(Instruccion, "", False, True)

            ' This fills the two new CLA columns for existing rows with the same values SQL Server
            ' gets from its DEFAULT clauses. It has to run after both ALTERs. PROMODE, TOTCOSCRC
            ' and MARGENCRC get no such UPDATE in this branch.
            Instruccion = "UPDATE CLA SET CPAICLA = '', CPAFCLA = 'ZZ'"
            Sql(Instruccion, "", False, True)

            Instruccion = "ALTER TABLE MODE ADD PROMODE INTEGER"
            Instruccion = Arregla_Sql(Instruccion)
            Sql(Instruccion, "", False, True)

            Instruccion = "ALTER TABLE CRC ADD TOTCOSCRC DECIMAL"
            Instruccion = Arregla_Sql(Instruccion)
            Sql(Instruccion, "", False, True)
            Instruccion = "ALTER TABLE CRC ADD MARGENCRC DECIMAL"
            Instruccion = Arregla_Sql(Instruccion)
            Sql(Instruccion, "", False, True)
        End If

        ' From here to the CLI column the statements are the same for both engines. They add
        ' nullable columns with no default, so existing rows hold NULL in them.
        Instruccion = "ALTER TABLE MODE ADD SUBMODE VARCHAR(10)"
        Instruccion = Arregla_Sql(Instruccion)
        Sql(Instruccion, "", False, True)
        Instruccion = "ALTER TABLE MODE ADD SPEMODE CHAR(1)"
        Instruccion = Arregla_Sql(Instruccion)
        Sql(Instruccion, "", False, True)

        Instruccion = "ALTER TABLE DPC ADD FEEDPC DATE"
        Instruccion = Arregla_Sql(Instruccion)
        Sql(Instruccion, "", False, True)

        Instruccion = "ALTER TABLE DPP ADD FEEDPP DATE"
        Instruccion = Arregla_Sql(Instruccion)
        Sql(Instruccion, "", False, True)

        Instruccion = "ALTER TABLE CPC ADD FECREACPC DATE"
        Instruccion = Arregla_Sql(Instruccion)
        Sql(Instruccion, "", False, True)
        Instruccion = "ALTER TABLE CPC ADD FEEPRECPC DATE"
        Instruccion = Arregla_Sql(Instruccion)
        Sql(Instruccion, "", False, True)
        Instruccion = "ALTER TABLE CPP ADD FEEPRECPP DATE"
        Instruccion = Arregla_Sql(Instruccion)
        Sql(Instruccion, "", False, True)

        Instruccion = "ALTER TABLE ART ADD DPVESTART INTEGER"
        Instruccion = Arregla_Sql(Instruccion)
        Sql(Instruccion, "", False, True)
        Instruccion = "ALTER TABLE ART ADD DPCESTART INTEGER"
        Instruccion = Arregla_Sql(Instruccion)
        Sql(Instruccion, "", False, True)

        ' This is the same engine split as above, for the four HCLI columns. The non-SQL-Server
        ' branch has no UPDATE after it, so existing HCLI rows keep NULL there.
        If SqlServer Then
            Instruccion = "ALTER TABLE HCLI ADD DOCHCLI CHAR(3) NOT NULL DEFAULT ''"
            Instruccion = Arregla_Sql(Instruccion)
            Sql(Instruccion, "", False, True)
            Instruccion = "ALTER TABLE HCLI ADD TIPHCLI CHAR(1) NOT NULL DEFAULT ''"
            Instruccion = Arregla_Sql(Instruccion)
            Sql(Instruccion, "", False, True)
            Instruccion = "ALTER TABLE HCLI ADD NUMHCLI INT NOT NULL DEFAULT 0"
            Instruccion = Arregla_Sql(Instruccion)
            Sql(Instruccion, "", False, True)
            Instruccion = "ALTER TABLE HCLI ADD PROHCLI INT NOT NULL DEFAULT 0"
            Instruccion = Arregla_Sql(Instruccion)
            Sql(Instruccion, "", False, True)
        Else
            Instruccion = "ALTER TABLE HCLI ADD DOCHCLI CHAR(3)"
            Instruccion = Arregla_Sql(Instruccion)
            Sql(Instruccion, "", False, True)
            Instruccion = "ALTER TABLE HCLI ADD TIPHCLI CHAR(1)"
            Instruccion = Arregla_Sql(Instruccion)
            Sql(Instruccion, "", False, True)
            Instruccion = "ALTER TABLE HCLI ADD NUMHCLI INT"
            Instruccion = Arregla_Sql(Instruccion)
            Sql(Instruccion, "", False, True)
            Instruccion = "ALTER TABLE HCLI ADD PROHCLI INT"
            Instruccion = Arregla_Sql(Instruccion)
            Sql(Instruccion, "", False, True)
        End If
        ' This is the last schema change of this step and runs on both engines.
        Instruccion = "ALTER TABLE CLI ADD CYCCODCLI VARCHAR(10)"
        Instruccion = Arregla_Sql(Instruccion)
        Sql(Instruccion, "", False, True)

        ' Aumentamos el número de versionado
        MiVersion = MiNewVer ' Nueva
        ' The version is written only after all the schema statements, and without the 'X' prefix,
        ' which replaces the marked value stored at the start. MiVersion was updated just before,
        ' so a following step computes its target from 595.
        Instruccion = "UPDATE VERSION SET VER = '" & MiNewVer & "'"
        Sql(Instruccion, "", False, True)
        ' The label shows the new version only once VERSION has been written.
        Abriendo.Text = "Nueva versión " & MiNewVer & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Adds twenty decimal columns PV2T01MODE to PV2T20MODE to MODE and twenty-nine VARCHAR(20)
    ''' columns NT01TAL to NT29TAL to TAL. It then copies data into the new TAL columns and removes
    ''' TAL rows with an empty code.
    ''' </summary>
    Public Sub Version_593_594()
        Dim MiNewVer, Instruccion As String
        Dim NumVer As Integer

        ' This is the same derivation as in the other steps. A version with 593 in the third to
        ' fifth characters becomes the same two leading characters followed by 594.
        NumVer = (Val(Mid(MiVersion, 3, 3)) + 1)
        MiNewVer = Mid(MiVersion, 1, 2) & Format(NumVer, "000") ' Nueva versión
        ' Deshabilitamos la versión actual y ponemos en la de Abriendo
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiNewVer & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNewVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        ' Most of this step is ALTER TABLE statements that each add one column. With Iniciando7
        ' set, a failing ADD does not stop the later ones or the TAL data copy.
        If Iniciando7 Then
            ' Pueden no existir los campos
            On Error Resume Next
        End If

        ' On SQL Server all twenty MODE columns are NOT NULL DEFAULT 0, so existing rows read 0.
        ' The other branch leaves them NULL.
        If SqlServer Then
            Instruccion = "ALTER TABLE MODE ADD PV2T01MODE DECIMAL NOT NULL DEFAULT 0"
            Instruccion = Arregla_Sql(Instruccion)
            Sql(Instruccion, "", False, True)
            Instruccion = "ALTER TABLE MODE ADD PV2T02MODE DECIMAL NOT NULL DEFAULT 0"
            Instruccion = Arregla_Sql(Instruccion)
            Sql(Instruccion, "", False, True)
            Instruccion = "ALTER TABLE MODE ADD PV2T03MODE DECIMAL NOT NULL DEFAULT 0"
            Instruccion = Arregla_Sql(Instruccion)
            Sql(Instruccion, "", False, True)
            Instruccion = "ALTER TABLE MODE ADD PV2T04MODE DECIMAL NOT NULL DEFAULT 0"
            Instruccion = Arregla_Sql(Instruccion)
            Sql(Instruccion, "", False, True)
            Instruccion = "ALTER TABLE MODE ADD PV2T05MODE DECIMAL NOT NULL DEFAULT 0"
            Instruccion = Arregla_Sql(Instruccion)
            Sql(Instruccion, "", False, True)
            Instruccion = "ALTER TABLE MODE ADD PV2T06MODE DECIMAL NOT NULL DEFAULT 0"
            Instruccion = Arregla_Sql(Instruccion)
            Sql(Instruccion, "", False, True)
            Instruccion = "ALTER TABLE MODE ADD PV2T07MODE DECIMAL NOT NULL DEFAULT 0"
            Instruccion = Arregla_Sql(Instruccion)
            Sql(Instruccion, "", False, True)
            Instruccion = "ALTER TABLE MODE ADD PV2T08MODE DECIMAL NOT NULL DEFAULT 0"
            Instruccion = Arregla_Sql(Instruccion)
            Sql(Instruccion, "", False, True)
            Instruccion = "ALTER TABLE MODE ADD PV2T09MODE DECIMAL NOT NULL DEFAULT 0"
            Instruccion = Arregla_Sql(Instruccion)
            Sql(Instruccion, "", False, True)
            Instruccion = "ALTER TABLE MODE ADD PV2T10MODE DECIMAL NOT NULL DEFAULT 0"
            Instruccion = Arregla_Sql(Instruccion)
            Sql(Instruccion, "", False, True)

            Instruccion = "ALTER TABLE MODE ADD PV2T11MODE DECIMAL NOT NULL DEFAULT 0"
            Instruccion = Arregla_Sql(Instruccion)
            Sql(Instruccion, "", False, True)
            Instruccion = "ALTER TABLE MODE ADD PV2T12MODE DECIMAL NOT NULL DEFAULT 0"
            Instruccion = Arregla_Sql(Instruccion)
            Sql(Instruccion, "", False, True)
            Instruccion = "ALTER TABLE MODE ADD PV2T13MODE DECIMAL NOT NULL DEFAULT 0"
            Instruccion = Arregla_Sql(Instruccion)
            Sql(Instruccion, "", False, True)
            Instruccion = "ALTER TABLE MODE ADD PV2T14MODE DECIMAL NOT NULL DEFAULT 0"
            Instruccion = Arregla_Sql(Instruccion)
            Sql(Instruccion, "", False, True)
            Instruccion = "ALTER TABLE MODE ADD PV2T15MODE DECIMAL NOT NULL DEFAULT 0"
            Instruccion = Arregla_Sql(Instruccion)
            Sql(Instruccion, "", False, True)
            Instruccion = "ALTER TABLE MODE ADD PV2T16MODE DECIMAL NOT NULL DEFAULT 0"
            Instruccion = Arregla_Sql(Instruccion)
            Sql(Instruccion, "", False, True)
            Instruccion = "ALTER TABLE MODE ADD PV2T17MODE DECIMAL NOT NULL DEFAULT 0"
            Instruccion = Arregla_Sql(Instruccion)
            Sql(Instruccion, "", False, True)
            Instruccion = "ALTER TABLE MODE ADD PV2T18MODE DECIMAL NOT NULL DEFAULT 0"
            Instruccion = Arregla_Sql(Instruccion)
            Sql(Instruccion, "", False, True)
            Instruccion = "ALTER TABLE MODE ADD PV2T19MODE DECIMAL NOT NULL DEFAULT 0"
            Instruccion = Arregla_Sql(Instruccion)
            Sql(Instruccion, "", False, True)
            Instruccion = "ALTER TABLE MODE ADD PV2T20MODE DECIMAL NOT NULL DEFAULT 0"
            Instruccion = Arregla_Sql(Instruccion)
            Sql(Instruccion, "", False, True)
        Else
            ' The nullable twin of the SQL Server list is not followed by an UPDATE, so PV2T01MODE
            ' to PV2T20MODE stay NULL for existing rows on this engine.
            Instruccion = "ALTER TABLE MODE ADD PV2T01MODE DECIMAL"
            Instruccion = Arregla_Sql(Instruccion)
            Sql(Instruccion, "", False, True)
            Instruccion = "ALTER TABLE MODE ADD PV2T02MODE DECIMAL"
            Instruccion = Arregla_Sql(Instruccion)
            Sql(Instruccion, "", False, True)
            Instruccion = "ALTER TABLE MODE ADD PV2T03MODE DECIMAL"
            Instruccion = Arregla_Sql(Instruccion)
            Sql(Instruccion, "", False, True)
            Instruccion = "ALTER TABLE MODE ADD PV2T04MODE DECIMAL"
            Instruccion = Arregla_Sql(Instruccion)
            Sql(Instruccion, "", False, True)
            Instruccion = "ALTER TABLE MODE ADD PV2T05MODE DECIMAL"
            Instruccion = Arregla_Sql(Instruccion)
            Sql(Instruccion, "", False, True)
            Instruccion = "ALTER TABLE MODE ADD PV2T06MODE DECIMAL"
            Instruccion = Arregla_Sql(Instruccion)
            Sql(Instruccion, "", False, True)
            Instruccion = "ALTER TABLE MODE ADD PV2T07MODE DECIMAL"
            Instruccion = Arregla_Sql(Instruccion)
            Sql(Instruccion, "", False, True)
            Instruccion = "ALTER TABLE MODE ADD PV2T08MODE DECIMAL"
            Instruccion = Arregla_Sql(Instruccion)
            Sql(Instruccion, "", False, True)
            Instruccion = "ALTER TABLE MODE ADD PV2T09MODE DECIMAL"
            Instruccion = Arregla_Sql(Instruccion)
            Sql(Instruccion, "", False, True)
            Instruccion = "ALTER TABLE MODE ADD PV2T10MODE DECIMAL"
            Instruccion = Arregla_Sql(Instruccion)
            Sql(Instruccion, "", False, True)

            Instruccion = "ALTER TABLE MODE ADD PV2T11MODE DECIMAL"
            Instruccion = Arregla_Sql(Instruccion)
            Sql(Instruccion, "", False, True)
            Instruccion = "ALTER TABLE MODE ADD PV2T12MODE DECIMAL"
            Instruccion = Arregla_Sql(Instruccion)
            Sql(Instruccion, "", False, True)
            Instruccion = "ALTER TABLE MODE ADD PV2T13MODE DECIMAL"
            Instruccion = Arregla_Sql(Instruccion)
            Sql(Instruccion, "", False, True)
            Instruccion = "ALTER TABLE MODE ADD PV2T14MODE DECIMAL"
            Instruccion = Arregla_Sql(Instruccion)
            Sql(Instruccion, "", False, True)
            Instruccion = "ALTER TABLE MODE ADD PV2T15MODE DECIMAL"
            Instruccion = Arregla_Sql(Instruccion)
            Sql(Instruccion, "", False, True)
            Instruccion = "ALTER TABLE MODE ADD PV2T16MODE DECIMAL"
            Instruccion = Arregla_Sql(Instruccion)
            Sql(Instruccion, "", False, True)
            Instruccion = "ALTER TABLE MODE ADD PV2T17MODE DECIMAL"
            Instruccion = Arregla_Sql(Instruccion)
            Sql(Instruccion, "", False, True)
            Instruccion = "ALTER TABLE MODE ADD PV2T18MODE DECIMAL"
            Instruccion = Arregla_Sql(Instruccion)
            Sql(Instruccion, "", False, True)
            Instruccion = "ALTER TABLE MODE ADD PV2T19MODE DECIMAL"
            Instruccion = Arregla_Sql(Instruccion)
            Sql(Instruccion, "", False, True)
            Instruccion = "ALTER TABLE MODE ADD PV2T20MODE DECIMAL"
            Instruccion = Arregla_Sql(Instruccion)
            Sql(Instruccion, "", False, True)
        End If

        ' These columns are added on both engines as nullable VARCHAR(20). All twenty-nine must
        ' exist before the UPDATE below refers to NT01TAL to NT20TAL.
        Instruccion = "ALTER TABLE TAL ADD NT01TAL VARCHAR(20)"
        Instruccion = Arregla_Sql(Instruccion)
        Sql(Instruccion, "", False, True)
        Instruccion = "ALTER TABLE TAL ADD NT02TAL VARCHAR(20)"
        Instruccion = Arregla_Sql(Instruccion)
        Sql(Instruccion, "", False, True)
        Instruccion = "ALTER TABLE TAL ADD NT03TAL VARCHAR(20)"
        Instruccion = Arregla_Sql(Instruccion)
        Sql(Instruccion, "", False, True)
        Instruccion = "ALTER TABLE TAL ADD NT04TAL VARCHAR(20)"
        Instruccion = Arregla_Sql(Instruccion)
        Sql(Instruccion, "", False, True)
        Instruccion = "ALTER TABLE TAL ADD NT05TAL VARCHAR(20)"
        Instruccion = Arregla_Sql(Instruccion)
        Sql(Instruccion, "", False, True)
        Instruccion = "ALTER TABLE TAL ADD NT06TAL VARCHAR(20)"
        Instruccion = Arregla_Sql(Instruccion)
        Sql(Instruccion, "", False, True)
        Instruccion = "ALTER TABLE TAL ADD NT07TAL VARCHAR(20)"
        Instruccion = Arregla_Sql(Instruccion)
        Sql(Instruccion, "", False, True)
        Instruccion = "ALTER TABLE TAL ADD NT08TAL VARCHAR(20)"
        Instruccion = Arregla_Sql(Instruccion)
        Sql(Instruccion, "", False, True)
        Instruccion = "ALTER TABLE TAL ADD NT09TAL VARCHAR(20)"
        Instruccion = Arregla_Sql(Instruccion)
        Sql(Instruccion, "", False, True)
        Instruccion = "ALTER TABLE TAL ADD NT10TAL VARCHAR(20)"
        Instruccion = Arregla_Sql(Instruccion)
        Sql(Instruccion, "", False, True)
        Instruccion = "ALTER TABLE TAL ADD NT11TAL VARCHAR(20)"
        Instruccion = Arregla_Sql(Instruccion)
        Sql(Instruccion, "", False, True)
        Instruccion = "ALTER TABLE TAL ADD NT12TAL VARCHAR(20)"
        Instruccion = Arregla_Sql(Instruccion)
        Sql(Instruccion, "", False, True)
        Instruccion = "ALTER TABLE TAL ADD NT13TAL VARCHAR(20)"
        Instruccion = Arregla_Sql(Instruccion)
        Sql(Instruccion, "", False, True)
        Instruccion = "ALTER TABLE TAL ADD NT14TAL VARCHAR(20)"
        Instruccion = Arregla_Sql(Instruccion)
        Sql(Instruccion, "", False, True)
        Instruccion = "ALTER TABLE TAL ADD NT15TAL VARCHAR(20)"
        Instruccion = Arregla_Sql(Instruccion)
        Sql(Instruccion, "", False, True)
        Instruccion = "ALTER TABLE TAL ADD NT16TAL VARCHAR(20)"
        Instruccion = Arregla_Sql(Instruccion)
        Sql(Instruccion, "", False, True)
        Instruccion = "ALTER TABLE TAL ADD NT17TAL VARCHAR(20)"
        Instruccion = Arregla_Sql(Instruccion)
        Sql(Instruccion, "", False, True)
        Instruccion = "ALTER TABLE TAL ADD NT18TAL VARCHAR(20)"
        Instruccion = Arregla_Sql(Instruccion)
        Sql(Instruccion, "", False, True)
        Instruccion = "ALTER TABLE TAL ADD NT19TAL VARCHAR(20)"
        Instruccion = Arregla_Sql(Instruccion)
        Sql(Instruccion, "", False, True)
        Instruccion = "ALTER TABLE TAL ADD NT20TAL VARCHAR(20)"
        Instruccion = Arregla_Sql(Instruccion)
        Sql(Instruccion, "", False, True)
        Instruccion = "ALTER TABLE TAL ADD NT21TAL VARCHAR(20)"
        Instruccion = Arregla_Sql(Instruccion)
        Sql(Instruccion, "", False, True)
        Instruccion = "ALTER TABLE TAL ADD NT22TAL VARCHAR(20)"
        Instruccion = Arregla_Sql(Instruccion)
        Sql(Instruccion, "", False, True)
        Instruccion = "ALTER TABLE TAL ADD NT23TAL VARCHAR(20)"
        Instruccion = Arregla_Sql(Instruccion)
        Sql(Instruccion, "", False, True)
        Instruccion = "ALTER TABLE TAL ADD NT24TAL VARCHAR(20)"
        Instruccion = Arregla_Sql(Instruccion)
        Sql(Instruccion, "", False, True)
        Instruccion = "ALTER TABLE TAL ADD NT25TAL VARCHAR(20)"
        Instruccion = Arregla_Sql(Instruccion)
        Sql(Instruccion, "", False, True)
        Instruccion = "ALTER TABLE TAL ADD NT26TAL VARCHAR(20)"
        Instruccion = Arregla_Sql(Instruccion)
        Sql(Instruccion, "", False, True)
        Instruccion = "ALTER TABLE TAL ADD NT27TAL VARCHAR(20)"
        Instruccion = Arregla_Sql(Instruccion)
        Sql(Instruccion, "", False, True)
        Instruccion = "ALTER TABLE TAL ADD NT28TAL VARCHAR(20)"
        Instruccion = Arregla_Sql(Instruccion)
        Sql(Instruccion, "", False, True)
        Instruccion = "ALTER TABLE TAL ADD NT29TAL VARCHAR(20)"
        Instruccion = Arregla_Sql(Instruccion)
        Sql(Instruccion, "", False, True)

        ' This copies T01TAL to T20TAL into NT01TAL to NT20TAL row by row, so the new columns
        ' start with the existing values. NT21TAL to NT29TAL are not assigned and stay NULL. The
        ' statement depends on the ALTERs above having run first.
        Instruccion = "UPDATE TAL SET NT01TAL = T01TAL, NT02TAL = T02TAL, NT03TAL = T03TAL, NT04TAL = T04TAL, NT05TAL = T05TAL, NT06TAL = T06TAL, NT07TAL = T07TAL, NT08TAL = T08TAL, NT09TAL = T09TAL, NT10TAL = T10TAL, NT11TAL = T11TAL, NT12TAL = T12TAL, NT13TAL = T13TAL, NT14TAL = T14TAL, NT15TAL = T15TAL, NT16TAL = T16TAL, NT17TAL = T17TAL, NT18TAL = T18TAL, NT19TAL = T19TAL, NT20TAL = T20TAL"
        Sql(Instruccion, "", False, True)

        ' Only rows whose CODTAL equals the empty string are removed. Under standard SQL
        ' comparison, rows with a NULL CODTAL do not match and are kept.
        Instruccion = "DELETE FROM TAL WHERE CODTAL = ''"
        Sql(Instruccion, "", False, True)

        ' Aumentamos el número de versionado
        MiVersion = MiNewVer ' Nueva
        ' The new version is stored without the 'X' prefix only after the TAL copy and delete.
        ' MiVersion is already advanced, so the 594 to 595 step would compute 595 from it.
        Instruccion = "UPDATE VERSION SET VER = '" & MiNewVer & "'"
        Sql(Instruccion, "", False, True)
        ' This message replaces the progress text set at the start of the step.
        Abriendo.Text = "Nueva versión " & MiNewVer & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' This is the smallest step. It adds one nullable CHAR(2) column to OPECC, with no
    ''' engine-specific branch and no data change.
    ''' </summary>
    Public Sub Version_592_593()
        Dim MiNewVer, Instruccion As String
        Dim NumVer As Integer

        NumVer = (Val(Mid(MiVersion, 3, 3)) + 1)
        MiNewVer = Mid(MiVersion, 1, 2) & Format(NumVer, "000") ' Nueva versión
        ' Deshabilitamos la versión actual y ponemos en la de Abriendo
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        ' The debug entry and the label both show Glo_Catalogo alongside the old and new version,
        ' which identifies the catalog being upgraded.
        Depura("Actualizando versión " & MiVersion & " a " & MiNewVer & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNewVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        ' With Iniciando7 set, a failure of the single ALTER below is skipped and the version is
        ' still advanced to 593. Without it, the error leaves the version stored with its 'X'
        ' prefix.
        If Iniciando7 Then
            ' Pueden no existir los campos
            On Error Resume Next
        End If

        ' The column is added with no NOT NULL or DEFAULT on either engine, so existing OPECC rows
        ' hold NULL in CLAOPECC.
        Instruccion = "ALTER TABLE OPECC ADD CLAOPECC CHAR(2)"
        Instruccion = Arregla_Sql(Instruccion)
        Sql(Instruccion, "", False, True)

        ' Aumentamos el número de versionado
        MiVersion = MiNewVer ' Nueva
        ' This runs only after the OPECC change and stores the new version without the 'X' prefix.
        ' The assignment just above sets MiVersion to it for the next step.
        Instruccion = "UPDATE VERSION SET VER = '" & MiNewVer & "'"
        Sql(Instruccion, "", False, True)
        ' DoEvents after the final text lets the label repaint before control returns to the
        ' caller.
        Abriendo.Text = "Nueva versión " & MiNewVer & " actualizada"
        Application.DoEvents()
    End Sub

End Class
