' Upgrades the database schema one step at a time, and each public Version_ method raises the
' stored version number by one. Every step has the same shape: derive the next version from
' MiVersion, mark the VERSION table with an X in front of the current value, show progress on
' Abriendo, run its schema statements through Sql, then store the new value in both MiVersion and
' VERSION. Each step reads MiVersion and writes it back, so the steps must be called one after
' another in ascending order. Version_974_975 alters the OPECPO table that Version_972_973
' creates. Failing schema statements are skipped only while Iniciando7 is True.
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Drawing.Printing
Imports Microsoft.VisualBasic
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine

Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Creates the DPCPREP table with fourteen NOT NULL columns and a unique four-column key. The
    ''' step adds one to whatever MiVersion holds, whatever the method name says.
    ''' </summary>
    Public Sub Version_978_979()
        Dim wNuevaversion As String

        Dim wNumeroversion As Integer

        ' The version string is read as two leading characters followed by a three-digit number in
        ' positions 3 to 5. For MiVersion "01978", Val("978") + 1 gives 979 and the next line
        ' builds "01979". Val returns 0 when the text does not start with digits, which gives
        ' "001". For 999, Format gives "1000", a four-digit tail.
        wNumeroversion = Val(Mid(MiVersion, 3, 3)) + 1
        wNuevaversion = Mid(MiVersion, 1, 2) & Format(wNumeroversion, "000")

        ' The X-marked old value is written before any schema change and is replaced only by the
        ' final UPDATE. If the step stops partway, VERSION still holds the X-marked value.
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & wNuevaversion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & wNuevaversion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        ' Lets the form repaint the label text and the wait cursor before the schema statements
        ' keep the UI thread busy.
        Application.DoEvents()
        ' From here on, while Iniciando7 is True, a failing statement is skipped and the step
        ' still goes on to record the new version. An example is adding a column that already
        ' exists. When Iniciando7 is False, no handler is set here, so an error raised by these
        ' calls leaves the method before VERSION is rewritten.
        If Iniciando7 Then On Error Resume Next
        Dim wSQL As String
        wSQL = "CREATE TABLE DPCPREP (" &
               " DOCDPCPREP CHAR(3) NOT NULL , " &
               " TIPDPCPREP CHAR(1) NOT NULL , " &
               " NUMDPCPREP INTEGER NOT NULL , " &
               " LINDPCPREP INTEGER NOT NULL , " &
               " FECDPCPREP DATE NOT NULL , " &
               " HORDPCPREP DECIMAL NOT NULL , " &
               " ARTDPCPREP VARCHAR(15) NOT NULL , " &
               " ALMDPCPREP INTEGER NOT NULL , " &
               " LOTDPCPREP VARCHAR(20) NOT NULL , " &
               " CAJDPCPREP INTEGER NOT NULL , " &
               " UNICAJDPCPREP DECIMAL NOT NULL , " &
               " CANDPCPREP DECIMAL NOT NULL " &
               " , " &
               " PESDPCPREP DECIMAL NOT NULL " &
               " , " &
               " USUDPCPREP CHAR(10) NOT NULL )"
        ' The CREATE TABLE text goes through Arregla_Sql first. The key statements below are sent
        ' to Sql exactly as written.
        Sql(Arregla_Sql(wSQL), "", False, True)
        '-
        If SqlServer Then
            ' The key is DOCDPCPREP, TIPDPCPREP, NUMDPCPREP and LINDPCPREP together. On SqlServer
            ' it is added as a clustered primary key WITH NOCHECK. Otherwise a unique index with
            ' the same name and columns is created. Both reject a second row with the same four
            ' values.
            Sql("ALTER TABLE [DPCPREP] WITH NOCHECK ADD CONSTRAINT [I_DPCPREP] PRIMARY KEY CLUSTERED ([DOCDPCPREP],[TIPDPCPREP],[NUMDPCPREP],[LINDPCPREP]) ON [PRIMARY]", "", False, True)
        Else
            Sql("CREATE UNIQUE INDEX [I_DPCPREP] ON [DPCPREP]([DOCDPCPREP],[TIPDPCPREP],[NUMDPCPREP],[LINDPCPREP])", "", False, True)
        End If

        ' MiVersion is updated along with VERSION because the next step derives its own number
        ' from MiVersion, not from the table.
        MiVersion = wNuevaversion
        Sql("UPDATE VERSION SET VER = '" & wNuevaversion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & wNuevaversion & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Adds the same pair of DECIMAL columns to DF1 and to DF2, each named with its table's suffix.
    ''' </summary>
    Public Sub Version_977_978()
        Dim wNuevaversion As String

        Dim wNumeroversion As Integer

        wNumeroversion = Val(Mid(MiVersion, 3, 3)) + 1
        wNuevaversion = Mid(MiVersion, 1, 2) & Format(wNumeroversion, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & wNuevaversion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & wNuevaversion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        ' Each ALTER is a separate call, so under Iniciando7 a failure on one column does not stop
        ' the others.
        Sql(Arregla_Sql("ALTER TABLE DF1 ADD PESOBDF1 DECIMAL"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE DF1 ADD TARADF1 DECIMAL"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE DF2 ADD PESOBDF2 DECIMAL"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE DF2 ADD TARADF2 DECIMAL"), "", False, True)

        MiVersion = wNuevaversion
        Sql("UPDATE VERSION SET VER = '" & wNuevaversion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & wNuevaversion & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Adds one VARCHAR(12) column to BCO. No existing rows are filled.
    ''' </summary>
    Public Sub Version_976_977()
        Dim wNuevaversion As String

        Dim wNumeroversion As Integer

        wNumeroversion = Val(Mid(MiVersion, 3, 3)) + 1
        wNuevaversion = Mid(MiVersion, 1, 2) & Format(wNumeroversion, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & wNuevaversion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & wNuevaversion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        Sql(Arregla_Sql("ALTER TABLE BCO ADD BICBCO VARCHAR(12)"), "", False, True)

        MiVersion = wNuevaversion
        Sql("UPDATE VERSION SET VER = '" & wNuevaversion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & wNuevaversion & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Adds twenty DECIMAL columns to MODE and, under one Empresa condition, fills them from
    ''' existing columns.
    ''' </summary>
    Public Sub Version_975_976()
        Dim wNuevaversion As String

        Dim wNumeroversion As Integer
        Dim Campo As Short

        wNumeroversion = Val(Mid(MiVersion, 3, 3)) + 1
        wNuevaversion = Mid(MiVersion, 1, 2) & Format(wNumeroversion, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & wNuevaversion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & wNuevaversion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        ' Format(Campo, "00") pads the counter to two digits, so the loop runs from UPCT01MODE to
        ' UPCT20MODE. For example, Campo = 7 sends "ALTER TABLE MODE ADD UPCT07MODE DECIMAL".
        For Campo = 1 To 20
            Sql(Arregla_Sql("ALTER TABLE MODE ADD UPCT" & Format(Campo, "00") & "MODE DECIMAL"), "", False, True)
        Next

        ' The copy runs only when Empresa returns True for this argument. Each UPDATE has no WHERE
        ' clause, so every row's UPCTnnMODE takes the value of the matching PV2TnnMODE column.
        ' These statements are not passed through Arregla_Sql. They also need the new columns from
        ' the loop above to exist.
        If Empresa("DRADARIO") Then
            For Campo = 1 To 20
                Sql("UPDATE MODE SET UPCT" & Format(Campo, "00") & "MODE = PV2T" & Format(Campo, "00") & "MODE", "", False, True)
            Next
        End If

        MiVersion = wNuevaversion
        Sql("UPDATE VERSION SET VER = '" & wNuevaversion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & wNuevaversion & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Adds ORDOPECPO to OPECPO, so Version_972_973 must already have created that table in this
    ''' database.
    ''' </summary>
    Public Sub Version_974_975()
        Dim wNuevaversion As String

        Dim wNumeroversion As Integer

        wNumeroversion = Val(Mid(MiVersion, 3, 3)) + 1
        wNuevaversion = Mid(MiVersion, 1, 2) & Format(wNumeroversion, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & wNuevaversion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & wNuevaversion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        Sql(Arregla_Sql("ALTER TABLE OPECPO ADD ORDOPECPO VARCHAR(5)"), "", False, True)

        MiVersion = wNuevaversion
        Sql("UPDATE VERSION SET VER = '" & wNuevaversion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & wNuevaversion & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Adds two text columns to MODE of different lengths, VARCHAR(15) and CHAR(2).
    ''' </summary>
    Public Sub Version_973_974()
        Dim wNuevaversion As String

        Dim wNumeroversion As Integer

        wNumeroversion = Val(Mid(MiVersion, 3, 3)) + 1
        wNuevaversion = Mid(MiVersion, 1, 2) & Format(wNumeroversion, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & wNuevaversion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & wNuevaversion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        Sql(Arregla_Sql("ALTER TABLE MODE ADD EANPATMODE VARCHAR(15)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE MODE ADD EANCALMODE CHAR(2)"), "", False, True)

        MiVersion = wNuevaversion
        Sql("UPDATE VERSION SET VER = '" & wNuevaversion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & wNuevaversion & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Creates OPECPO keyed on CODOPECPO, then adds two columns to OPE. The three other OPECPO
    ''' columns allow NULL.
    ''' </summary>
    Public Sub Version_972_973()
        Dim wNuevaversion As String

        Dim wNumeroversion As Integer

        wNumeroversion = Val(Mid(MiVersion, 3, 3)) + 1
        wNuevaversion = Mid(MiVersion, 1, 2) & Format(wNumeroversion, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & wNuevaversion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & wNuevaversion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        ' The whole CREATE TABLE is built inline and passed through Arregla_Sql, like the DPCPREP
        ' definition in Version_978_979.
        Sql(Arregla_Sql("CREATE TABLE OPECPO (" &
                        " CODOPECPO INTEGER NOT NULL , " &
                        " CPOIOPECPO VARCHAR(8), " &
                        " CPOFOPECPO VARCHAR(8), " &
                        " OPEOPECPO INTEGER" &
                        " ) "), "", False, True)
        ' The same SqlServer split as for DPCPREP applies. It gives a clustered primary key there
        ' and a unique index elsewhere, both on CODOPECPO alone.
        If SqlServer Then
            Sql("ALTER TABLE [OPECPO] WITH NOCHECK ADD CONSTRAINT [I_OPECPO] PRIMARY KEY CLUSTERED ([CODOPECPO]) ON [PRIMARY]", "", False, True)
        Else
            Sql("CREATE UNIQUE INDEX [I_OPECPO] ON [OPECPO]([CODOPECPO])", "", False, True)
        End If
        Sql(Arregla_Sql("ALTER TABLE OPE ADD HORTRAOPE DECIMAL"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE OPE ADD HORNUMOPE INTEGER"), "", False, True)

        MiVersion = wNuevaversion
        Sql("UPDATE VERSION SET VER = '" & wNuevaversion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & wNuevaversion & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Adds two CHAR(1) columns to BAL and three columns to POR: two INTEGER and one DECIMAL.
    ''' </summary>
    Public Sub Version_971_972()
        Dim wNuevaversion As String

        Dim wNumeroversion As Integer

        wNumeroversion = Val(Mid(MiVersion, 3, 3)) + 1
        wNuevaversion = Mid(MiVersion, 1, 2) & Format(wNumeroversion, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & wNuevaversion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & wNuevaversion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        Sql(Arregla_Sql("ALTER TABLE BAL ADD SERBAL CHAR(1)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE BAL ADD GENFACBAL CHAR(1)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE POR ADD ALMIPOR INTEGER"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE POR ADD ALMFPOR INTEGER"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE POR ADD IMPCANPOR DECIMAL"), "", False, True)

        MiVersion = wNuevaversion
        Sql("UPDATE VERSION SET VER = '" & wNuevaversion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & wNuevaversion & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Adds EAN01MODE through EAN20MODE to MODE, all VARCHAR(15). Each column is written out as its
    ''' own statement rather than built in a loop as in Version_975_976.
    ''' </summary>
    Public Sub Version_970_971()
        Dim wNuevaversion As String

        Dim wNumeroversion As Integer

        wNumeroversion = Val(Mid(MiVersion, 3, 3)) + 1
        wNuevaversion = Mid(MiVersion, 1, 2) & Format(wNumeroversion, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & wNuevaversion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & wNuevaversion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        Sql(Arregla_Sql("ALTER TABLE MODE ADD EAN01MODE VARCHAR(15)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE MODE ADD EAN02MODE VARCHAR(15)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE MODE ADD EAN03MODE VARCHAR(15)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE MODE ADD EAN04MODE VARCHAR(15)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE MODE ADD EAN05MODE VARCHAR(15)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE MODE ADD EAN06MODE VARCHAR(15)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE MODE ADD EAN07MODE VARCHAR(15)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE MODE ADD EAN08MODE VARCHAR(15)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE MODE ADD EAN09MODE VARCHAR(15)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE MODE ADD EAN10MODE VARCHAR(15)"), "", False, True)

        ' The second block of ten continues the same numbering. A change to the type must be made
        ' on all twenty lines.
        Sql(Arregla_Sql("ALTER TABLE MODE ADD EAN11MODE VARCHAR(15)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE MODE ADD EAN12MODE VARCHAR(15)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE MODE ADD EAN13MODE VARCHAR(15)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE MODE ADD EAN14MODE VARCHAR(15)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE MODE ADD EAN15MODE VARCHAR(15)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE MODE ADD EAN16MODE VARCHAR(15)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE MODE ADD EAN17MODE VARCHAR(15)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE MODE ADD EAN18MODE VARCHAR(15)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE MODE ADD EAN19MODE VARCHAR(15)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE MODE ADD EAN20MODE VARCHAR(15)"), "", False, True)

        MiVersion = wNuevaversion
        Sql("UPDATE VERSION SET VER = '" & wNuevaversion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & wNuevaversion & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Adds two columns to CLA and one to CLN, all DECIMAL(16,9). These give an explicit precision
    ''' and scale, while the later steps use a plain DECIMAL.
    ''' </summary>
    Public Sub Version_969_970()
        Dim wNuevaversion As String

        Dim wNumeroversion As Integer

        wNumeroversion = Val(Mid(MiVersion, 3, 3)) + 1
        wNuevaversion = Mid(MiVersion, 1, 2) & Format(wNumeroversion, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & wNuevaversion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & wNuevaversion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        Sql(Arregla_Sql("ALTER TABLE CLA ADD CANMAXCLA DECIMAL(16,9)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE CLA ADD CANVENCLA DECIMAL(16,9)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE CLN ADD COSTRACLN DECIMAL(16,9)"), "", False, True)

        ' The same closing sequence as every other step. The new number is stored only after all
        ' three ALTERs have run or been skipped.
        MiVersion = wNuevaversion
        Sql("UPDATE VERSION SET VER = '" & wNuevaversion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & wNuevaversion & " actualizada"
        Application.DoEvents()
    End Sub

End Class
