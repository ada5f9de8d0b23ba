' Upgrades a database's schema and stored settings one version step at a time, with each public
' method handling exactly one step. Every method reads the shared MiVersion and derives the next
' number from it. It then marks the VERSION table with an X-prefixed copy of the current number,
' applies its table, column, index or CFGPRE changes through Sql, Sel and Graba, and finally
' writes the new number to both VERSION and MiVersion. Each step computes its target from
' MiVersion rather than from a fixed value, so the numbers only match the method names when the
' steps run in ascending order, each after the previous one finishes. SqlServer chooses between
' two ways of creating keys, and Iniciando7 decides whether runtime errors are skipped.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Data.OleDb
Imports System.Drawing.Printing
Imports Microsoft.Win32
Imports Microsoft.VisualBasic.FileIO
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices

Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Creates the CATANI table, with an integer key and a 50-character name, and then advances the
    ''' stored version by one.
    ''' </summary>
    Public Sub Version_732_733()
        Dim MiVentanaN As Integer
        Dim MiVersionN As String
        Dim mySql As String
        Dim Sql2 As String
        Dim Coleccion As String
        Dim Ds As DataSet
        Dim Rw As DataRow
        Dim CurTab As Integer
        Dim CurFld As Integer
        Dim TBNom As String
        Dim HuboError As Boolean
        '-------------------------------------------------------------------------------------
        '07.32 A 07.33
        '-------------------------------------------------------------------------------------
        MiVentanaN = Val(Mid(MiVersion, 3, 3)) + 1
        ' The previous line takes characters three to five of MiVersion as the step number. Here
        ' the first two characters are kept and the incremented number is padded back to three
        ' digits, so a current value of "07032" gives 33 and a new value of "07033". MiVersion
        ' itself is only reassigned near the end of the method, so until then it still holds the
        ' old number.
        MiVersionN = Mid(MiVersion, 1, 2) & Format(MiVentanaN, "000")
        '-------------------------------------------------------------------------------------
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        ' The X-prefixed write just before this call marks VERSION, for example as "X07032". The
        ' plain new number is only written after every change has run, so a run that stops in
        ' between leaves the X-marked value in the table.
        Call Depura("Actualizando versión " & MiVersion & " a " & MiVersionN & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiVersionN & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        ' DoEvents lets the form repaint the label and show the wait cursor before the blocking
        ' SQL work starts; otherwise the message might not appear until the step has ended.
        System.Windows.Forms.Application.DoEvents()
        ' When Iniciando7 is set, On Error Resume Next covers the rest of the method. Any
        ' statement that raises an error, such as creating a table that already exists, is
        ' skipped, and the final version write still runs. When it is not set, no handler is
        ' installed here.
        If Iniciando7 Then
            On Error Resume Next
        End If
        '-------------------------------------------------------------------------------------
        mySql = "CREATE TABLE CATANI ( " & _
        "CODCATANI INTEGER NOT NULL, " & _
        " NOMCATANI CHAR(50) " & _
        ") "
        ' Each hand-built DDL statement is passed through Arregla_Sql before Sql runs it; the key
        ' statements that follow are sent exactly as written.
        mySql = Arregla_Sql(mySql)
        Sql(mySql, "", False, True)
        ' On SQL Server the key is a clustered primary-key constraint added WITH NOCHECK. On other
        ' engines a unique index with the same name on the same column is created instead, so
        ' CODCATANI cannot repeat in either case.
        If SqlServer Then
            Sql("ALTER TABLE [CATANI] WITH NOCHECK ADD CONSTRAINT [I_CATANI] PRIMARY KEY CLUSTERED ([CODCATANI]) ON [PRIMARY]", "", False, True)
        Else
            Sql("CREATE UNIQUE INDEX [I_CATANI] ON [CATANI]([CODCATANI])", "", False, True)
        End If
        '-------------------------------------------------------------------------------------
        MiVersion = MiVersionN
        ' MiVersion is updated first, so the next step in the sequence derives its number from
        ' this new value. VERSION then receives the number without the X mark.
        Sql("UPDATE VERSION SET VER = '" & MiVersionN & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & MiVersionN & " actualizada"
        System.Windows.Forms.Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Creates two lookup tables, RAZANI and PAIANI, each with an integer code and a 50-character
    ''' name, keyed on the code in the same way as CATANI.
    ''' </summary>
    Public Sub Version_731_732()
        Dim MiVentanaN As Integer
        Dim MiVersionN As String
        Dim mySql As String
        Dim Sql2 As String
        Dim Coleccion As String
        Dim Ds As DataSet
        Dim Rw As DataRow
        Dim CurTab As Integer
        Dim CurFld As Integer
        Dim TBNom As String
        Dim HuboError As Boolean
        '-------------------------------------------------------------------------------------
        '07.31 A 07.32
        '-------------------------------------------------------------------------------------
        MiVentanaN = Val(Mid(MiVersion, 3, 3)) + 1
        MiVersionN = Mid(MiVersion, 1, 2) & Format(MiVentanaN, "000")
        '-------------------------------------------------------------------------------------
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Call Depura("Actualizando versión " & MiVersion & " a " & MiVersionN & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiVersionN & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If
        '-------------------------------------------------------------------------------------
        mySql = "CREATE TABLE RAZANI ( " & _
        "CODRAZANI INTEGER NOT NULL, " & _
        " NOMRAZANI CHAR(50) " & _
        ") "
        mySql = Arregla_Sql(mySql)
        ' RAZANI and its key are built before PAIANI is touched; the two tables do not depend on
        ' each other.
        Sql(mySql, "", False, True)
        If SqlServer Then
            Sql("ALTER TABLE [RAZANI] WITH NOCHECK ADD CONSTRAINT [I_RAZANI] PRIMARY KEY CLUSTERED ([CODRAZANI]) ON [PRIMARY]", "", False, True)
        Else
            Sql("CREATE UNIQUE INDEX [I_RAZANI] ON [RAZANI]([CODRAZANI])", "", False, True)
        End If
        ' The second table is created by separate statements. With errors skipped, a failure on
        ' RAZANI, for example because it already exists, does not stop PAIANI from being created.
        mySql = "CREATE TABLE PAIANI ( " & _
        "CODPAIANI INTEGER NOT NULL, " & _
        " NOMPAIANI CHAR(50) " & _
        ") "
        mySql = Arregla_Sql(mySql)
        Sql(mySql, "", False, True)
        If SqlServer Then
            Sql("ALTER TABLE [PAIANI] WITH NOCHECK ADD CONSTRAINT [I_PAIANI] PRIMARY KEY CLUSTERED ([CODPAIANI]) ON [PRIMARY]", "", False, True)
        Else
            Sql("CREATE UNIQUE INDEX [I_PAIANI] ON [PAIANI]([CODPAIANI])", "", False, True)
        End If
        '-------------------------------------------------------------------------------------
        MiVersion = MiVersionN
        Sql("UPDATE VERSION SET VER = '" & MiVersionN & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & MiVersionN & " actualizada"
        System.Windows.Forms.Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Adds two DECIMAL columns, CANACTDAP and PESACTDAP, to the existing DAP table; no data is
    ''' written to them here.
    ''' </summary>
    Public Sub Version_730_731()
        Dim MiVentanaN As Integer
        Dim MiVersionN As String
        Dim mySql As String
        Dim Sql2 As String
        Dim Coleccion As String
        Dim Ds As DataSet
        Dim Rw As DataRow
        Dim CurTab As Integer
        Dim CurFld As Integer
        Dim TBNom As String
        Dim HuboError As Boolean
        '-------------------------------------------------------------------------------------
        '07.30 A 07.31
        '-------------------------------------------------------------------------------------
        MiVentanaN = Val(Mid(MiVersion, 3, 3)) + 1
        MiVersionN = Mid(MiVersion, 1, 2) & Format(MiVentanaN, "000")
        '-------------------------------------------------------------------------------------
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Call Depura("Actualizando versión " & MiVersion & " a " & MiVersionN & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiVersionN & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If
        '-------------------------------------------------------------------------------------
        mySql = "ALTER TABLE DAP ADD CANACTDAP DECIMAL"
        mySql = Arregla_Sql(mySql)
        Sql(mySql, "", False, True)
        ' Each column is added by its own statement. With errors skipped, a column that already
        ' exists does not block the other column from being added.
        mySql = "ALTER TABLE DAP ADD PESACTDAP DECIMAL"
        mySql = Arregla_Sql(mySql)
        Sql(mySql, "", False, True)
        MiVersion = MiVersionN
        Sql("UPDATE VERSION SET VER = '" & MiVersionN & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & MiVersionN & " actualizada"
        System.Windows.Forms.Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Creates the FANI table with 19 columns keyed on CODFANI, mixing integer, short text, date,
    ''' one-character and decimal fields.
    ''' </summary>
    Public Sub Version_729_730()
        Dim MiVentanaN As Integer
        Dim MiVersionN As String
        Dim mySql As String
        Dim Sql2 As String
        Dim Coleccion As String
        Dim Ds As DataSet
        Dim Rw As DataRow
        Dim CurTab As Integer
        Dim CurFld As Integer
        Dim TBNom As String
        Dim HuboError As Boolean
        '-------------------------------------------------------------------------------------
        '07.29 A 07.30
        '-------------------------------------------------------------------------------------
        MiVentanaN = Val(Mid(MiVersion, 3, 3)) + 1
        MiVersionN = Mid(MiVersion, 1, 2) & Format(MiVentanaN, "000")
        '-------------------------------------------------------------------------------------
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Call Depura("Actualizando versión " & MiVersion & " a " & MiVersionN & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiVersionN & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If
        '-------------------------------------------------------------------------------------
        '-------------------------------------------------------------------------------------
        mySql = "CREATE TABLE FANI ( " & _
            "CODFANI INTEGER NOT NULL , " & _
            " DESFANI VARCHAR(20) , " & _
            " PNAFANI INTEGER , " & _
            " PCRFANI INTEGER , " & _
            " PSAFANI INTEGER , " & _
            " PDEFANI INTEGER , " & _
            " PPRFANI INTEGER , " & _
            " RSISFANI VARCHAR(20) , " & _
            " RSIDFANI VARCHAR(20) , " & _
            " CATFANI INTEGER , " & _
            " RAZFANI INTEGER , " & _
            " FSAFANI DATE , " & _
            " EDAFANI INTEGER , " & _
            " SEXFANI CHAR(1) , " & _
            " OBSFANI VARCHAR(25) , " & _
            " FNAFANI DATE , " & _
            " FDEFANI DATE , " & _
            " LOTFANI VARCHAR(20) , " & _
            " PESFANI DECIMAL )"
        ' Only CODFANI is declared NOT NULL; every other column accepts nulls. The only constraint
        ' this step adds is the key created below.
        mySql = Arregla_Sql(mySql)
        Sql(mySql, "", False, True)
        ' The key is built the same two ways as in the other table-creating steps, depending on
        ' the engine.
        If SqlServer Then
            Sql("ALTER TABLE [FANI] WITH NOCHECK ADD CONSTRAINT [I_FANI] PRIMARY KEY CLUSTERED ([CODFANI]) ON [PRIMARY]", "", False, True)
        Else
            Sql("CREATE UNIQUE INDEX [I_FANI] ON [FANI]([CODFANI])", "", False, True)
        End If
        '-------------------------------------------------------------------------------------
        MiVersion = MiVersionN
        Sql("UPDATE VERSION SET VER = '" & MiVersionN & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & MiVersionN & " actualizada"
        System.Windows.Forms.Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Adds the one-character column EORFAUETI to FAUETI. Existing rows are not filled in by this
    ''' step.
    ''' </summary>
    Public Sub Version_728_729()
        Dim MiVentanaN As Integer
        Dim MiVersionN As String
        Dim mySql As String
        Dim Sql2 As String
        Dim Coleccion As String
        Dim Ds As DataSet
        Dim Rw As DataRow
        Dim CurTab As Integer
        Dim CurFld As Integer
        Dim TBNom As String
        Dim HuboError As Boolean
        '-------------------------------------------------------------------------------------
        '07.28 A 07.29
        '-------------------------------------------------------------------------------------
        MiVentanaN = Val(Mid(MiVersion, 3, 3)) + 1
        MiVersionN = Mid(MiVersion, 1, 2) & Format(MiVentanaN, "000")
        '-------------------------------------------------------------------------------------
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Call Depura("Actualizando versión " & MiVersion & " a " & MiVersionN & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiVersionN & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If
        '-------------------------------------------------------------------------------------
        '-------------------------------------------------------------------------------------
        mySql = "ALTER TABLE FAUETI ADD EORFAUETI CHAR(1)"
        ' Apart from the version bookkeeping, this single statement is the step's only change.
        mySql = Arregla_Sql(mySql)
        Sql(mySql, "", False, True)
        '-------------------------------------------------------------------------------------
        MiVersion = MiVersionN
        Sql("UPDATE VERSION SET VER = '" & MiVersionN & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & MiVersionN & " actualizada"
        System.Windows.Forms.Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Creates ETIP, a table of 27 columns. Its three NOT NULL columns, DOCETIP, TIPETIP and
    ''' CDPETIP, are exactly the ones that make up its key.
    ''' </summary>
    Public Sub Version_727_728()
        Dim MiVentanaN As Integer
        Dim MiVersionN As String
        Dim mySql As String
        Dim Sql2 As String
        Dim Coleccion As String
        Dim Ds As DataSet
        Dim Rw As DataRow
        Dim CurTab As Integer
        Dim CurFld As Integer
        Dim TBNom As String
        Dim HuboError As Boolean
        '-------------------------------------------------------------------------------------
        '07.27 A 07.28
        '-------------------------------------------------------------------------------------
        MiVentanaN = Val(Mid(MiVersion, 3, 3)) + 1
        MiVersionN = Mid(MiVersion, 1, 2) & Format(MiVentanaN, "000")
        '-------------------------------------------------------------------------------------
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Call Depura("Actualizando versión " & MiVersion & " a " & MiVersionN & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiVersionN & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If
        '-------------------------------------------------------------------------------------
        '-------------------------------------------------------------------------------------
        mySql = "CREATE TABLE ETIP ( " & _
            "DOCETIP CHAR(3) NOT NULL , " & _
            " TIPETIP CHAR(1) NOT NULL , " & _
            " CDPETIP INTEGER NOT NULL , " & _
            " PROETIP INTEGER , " & _
            " DESETIP VARCHAR(50) , " & _
            " XXXETIP INTEGER , " & _
            " DIRETIP VARCHAR(50) , " & _
            " POBETIP VARCHAR(35) , " & _
            " CPOETIP CHAR(8) , " & _
            " MERETIP VARCHAR(35) , " & _
            " PORETIP CHAR(1) , " & _
            " ESTETIP CHAR(2) , " & _
            " EMBETIP CHAR(1) , " & _
            " NBUETIP INTEGER , " & _
            " FMEETIP VARCHAR(35) , " & _
            " DIEETIP INTEGER , " & _
            " PESETIP DECIMAL , " & _
            " VOLETIP DECIMAL , " & _
            " PRVETIP VARCHAR(25) , " & _
            " FECETIP DATE , " & _
            " LT1ETIP VARCHAR(10) , " & _
            " LT2ETIP VARCHAR(10) , " & _
            " LT3ETIP VARCHAR(10) , " & _
            " LT4ETIP VARCHAR(10) , " & _
            " LT5ETIP VARCHAR(10) , " & _
            " PAIETIP VARCHAR(50) , " & _
            " MODETIP CHAR(1) " & _
            ")"
        mySql = Arregla_Sql(mySql)
        Sql(mySql, "", False, True)
        ' The key spans all three columns in that order. The same DOCETIP and TIPETIP pair may
        ' therefore appear many times, as long as CDPETIP differs. For example, rows with CDPETIP
        ' 1 and 2 under one pair can coexist.
        If SqlServer Then
            Sql("ALTER TABLE [ETIP] WITH NOCHECK ADD CONSTRAINT [I_ETIP] PRIMARY KEY CLUSTERED ([DOCETIP],[TIPETIP],[CDPETIP]) ON [PRIMARY]", "", False, True)
        Else
            Sql("CREATE UNIQUE INDEX [I_ETIP] ON [ETIP]([DOCETIP],[TIPETIP],[CDPETIP])", "", False, True)
        End If
        '-------------------------------------------------------------------------------------
        MiVersion = MiVersionN
        Sql("UPDATE VERSION SET VER = '" & MiVersionN & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & MiVersionN & " actualizada"
        System.Windows.Forms.Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Extends three related CFGPRE settings for one form by appending one entry to each
    ''' pipe-separated value. The extra Ds2 holds the companion rows read inside the loop.
    ''' </summary>
    Public Sub Version_726_727()
        Dim MiVentanaN As Integer
        Dim MiVersionN As String
        Dim mySql As String
        Dim Sql2 As String
        Dim Coleccion As String
        Dim Ds As DataSet
        Dim Ds2 As DataSet
        Dim Rw As DataRow
        Dim CurTab As Integer
        Dim CurFld As Integer
        Dim TBNom As String
        Dim HuboError As Boolean
        '-------------------------------------------------------------------------------------
        '07.26 A 07.27
        '-------------------------------------------------------------------------------------
        MiVentanaN = Val(Mid(MiVersion, 3, 3)) + 1
        MiVersionN = Mid(MiVersion, 1, 2) & Format(MiVentanaN, "000")
        '-------------------------------------------------------------------------------------
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Call Depura("Actualizando versión " & MiVersion & " a " & MiVersionN & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiVersionN & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If
        '-------------------------------------------------------------------------------------
        Ds = Sel("SELECT * FROM CFGPRE WHERE CLACFGPRE LIKE 'FRM.M-ART.SELFRM'", "", "", False, False, "", "", False)
        For Each Rw In Ds.Tables(0).Rows
            ' Checking for EXIST stops the entry from being added twice. Once the appended text is
            ' saved, a rerun finds EXIST in the value and skips the row. InStr returns 0 only when
            ' the text is absent.
            If InStr(Rw.Item("VALCFGPRE"), "EXIST") = 0 Then
                ' The value is first passed through Cadena and then Quita_Parentesis. The next
                ' line appends one more pipe-separated entry: the expression ENTART minus SALART
                ' under the alias EXIST_N1.
                Rw.Item("VALCFGPRE") = Quita_Parentesis(Cadena(Rw.Item("VALCFGPRE")))
                Rw.Item("VALCFGPRE") = Rw.Item("VALCFGPRE") & "|(ENTART-SALART) AS EXIST_N1"

                ' Graba writes the changed row back to CFGPRE. This happens before the companion
                ' settings are read, so the three updates are saved one after another and not as
                ' one unit.
                Call Graba("CFGPRE", Rw, "S", "", False, "", "", "", "", "")

                ' NSEFRM and TSEFRM each get one matching entry, an empty one and a 0, so all
                ' three settings gain one entry together. These reads run inside the loop, once
                ' for each SELFRM row that lacks EXIST. Each companion key is skipped when no row
                ' exists for it.
                Ds2 = Sel("SELECT * FROM CFGPRE WHERE CLACFGPRE LIKE 'FRM.M-ART.NSEFRM'", "", "", False, False, "", "", False)
                If Ds2.Tables(0).Rows.Count > 0 Then
                    Ds2.Tables(0).Rows(0).Item("VALCFGPRE") = Quita_Parentesis(Cadena(Ds2.Tables(0).Rows(0).Item("VALCFGPRE")))
                    Ds2.Tables(0).Rows(0).Item("VALCFGPRE") = Ds2.Tables(0).Rows(0).Item("VALCFGPRE") & "|"
                    Call Graba("CFGPRE", Ds2.Tables(0).Rows(0), "S", "", False, "", "", "", "", "")
                End If

                Ds2 = Sel("SELECT * FROM CFGPRE WHERE CLACFGPRE LIKE 'FRM.M-ART.TSEFRM'", "", "", False, False, "", "", False)
                If Ds2.Tables(0).Rows.Count > 0 Then
                    ' Only the first returned row is changed. The value goes through the same
                    ' Cadena and Quita_Parentesis pass before "|0" is appended.
                    Ds2.Tables(0).Rows(0).Item("VALCFGPRE") = Quita_Parentesis(Cadena(Ds2.Tables(0).Rows(0).Item("VALCFGPRE")))
                    Ds2.Tables(0).Rows(0).Item("VALCFGPRE") = Ds2.Tables(0).Rows(0).Item("VALCFGPRE") & "|0"
                    Call Graba("CFGPRE", Ds2.Tables(0).Rows(0), "S", "", False, "", "", "", "", "")
                End If
            End If
        Next
        '-------------------------------------------------------------------------------------
        MiVersion = MiVersionN
        ' The version advances even when no SELFRM row needed changing.
        Sql("UPDATE VERSION SET VER = '" & MiVersionN & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & MiVersionN & " actualizada"
        System.Windows.Forms.Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Rewrites every CFGPRE value that contains TABVISIBLE=11 so that it reads TABVISIBLE=12,
    ''' whatever setting key the value belongs to.
    ''' </summary>
    Public Sub Version_725_726()
        Dim MiVentanaN As Integer
        Dim MiVersionN As String
        Dim mySql As String
        Dim Sql2 As String
        Dim Coleccion As String
        Dim Ds As DataSet
        Dim Rw As DataRow
        Dim CurTab As Integer
        Dim CurFld As Integer
        Dim TBNom As String
        Dim HuboError As Boolean
        '-------------------------------------------------------------------------------------
        '07.25 A 07.26
        '-------------------------------------------------------------------------------------
        MiVentanaN = Val(Mid(MiVersion, 3, 3)) + 1
        MiVersionN = Mid(MiVersion, 1, 2) & Format(MiVentanaN, "000")
        '-------------------------------------------------------------------------------------
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Call Depura("Actualizando versión " & MiVersion & " a " & MiVersionN & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiVersionN & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If
        '-------------------------------------------------------------------------------------
        Ds = Sel("SELECT * FROM CFGPRE WHERE VALCFGPRE LIKE '%TABVISIBLE=11%'", "", "", False, False, "", "", False)
        For Each Rw In Ds.Tables(0).Rows
            ' Replace changes every occurrence within the value, so a rerun finds nothing left to
            ' match. Longer numbers that start with 11 are also caught: TABVISIBLE=110 becomes
            ' TABVISIBLE=120.
            Rw.Item("VALCFGPRE") = Replace(Rw.Item("VALCFGPRE"), "TABVISIBLE=11", "TABVISIBLE=12")
            ' Each row is saved as soon as it is changed, so rows already written stay changed
            ' even if a later row fails.
            Call Graba("CFGPRE", Rw, "S", "", False, "", "", "", "", "")
        Next
        '-------------------------------------------------------------------------------------
        MiVersion = MiVersionN
        Sql("UPDATE VERSION SET VER = '" & MiVersionN & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & MiVersionN & " actualizada"
        System.Windows.Forms.Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Adds the text column TEL, up to 15 characters, to ETIEAN.
    ''' </summary>
    Public Sub Version_724_725()
        Dim MiVentanaN As Integer
        Dim MiVersionN As String
        Dim mySql As String
        Dim Sql2 As String
        Dim Coleccion As String
        Dim Ds As DataSet
        Dim Rw As DataRow
        Dim CurTab As Integer
        Dim CurFld As Integer
        Dim TBNom As String
        Dim HuboError As Boolean
        '-------------------------------------------------------------------------------------
        '07.24 A 07.25
        '-------------------------------------------------------------------------------------
        MiVentanaN = Val(Mid(MiVersion, 3, 3)) + 1
        MiVersionN = Mid(MiVersion, 1, 2) & Format(MiVentanaN, "000")
        '-------------------------------------------------------------------------------------
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Call Depura("Actualizando versión " & MiVersion & " a " & MiVersionN & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiVersionN & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If
        '-------------------------------------------------------------------------------------
        mySql = "ALTER TABLE ETIEAN ADD TEL VARCHAR(15)"
        mySql = Arregla_Sql(mySql)
        Sql(mySql, "", False, True)
        '-------------------------------------------------------------------------------------
        MiVersion = MiVersionN
        Sql("UPDATE VERSION SET VER = '" & MiVersionN & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & MiVersionN & " actualizada"
        System.Windows.Forms.Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Only SQL Server databases get a change in this step; on other engines it just advances the
    ''' version.
    ''' </summary>
    Public Sub Version_723_724()
        Dim MiVentanaN As Integer
        Dim MiVersionN As String
        Dim mySql As String
        Dim Sql2 As String
        Dim Coleccion As String
        Dim Ds As DataSet
        Dim Rw As DataRow
        Dim CurTab As Integer
        Dim CurFld As Integer
        Dim TBNom As String
        Dim HuboError As Boolean
        '-------------------------------------------------------------------------------------
        '07.23 A 07.24
        '-------------------------------------------------------------------------------------
        MiVentanaN = Val(Mid(MiVersion, 3, 3)) + 1
        MiVersionN = Mid(MiVersion, 1, 2) & Format(MiVentanaN, "000")
        '-------------------------------------------------------------------------------------
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Call Depura("Actualizando versión " & MiVersion & " a " & MiVersionN & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiVersionN & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If
        '-------------------------------------------------------------------------------------
        If SqlServer Then
            ' Nulls are replaced with empty text first, because changing SUBART to NOT NULL fails
            ' while any row still holds a null. Reversing these two statements would make the
            ' ALTER fail on such data.
            mySql = "UPDATE ART SET SUBART = '' WHERE SUBART IS NULL"
            mySql = Arregla_Sql(mySql)
            Sql(mySql, "", False, True)
            ' The column is redeclared as VARCHAR(10) NOT NULL, so any existing SUBART value
            ' longer than 10 characters would make this statement fail.
            mySql = "ALTER TABLE ART ALTER COLUMN SUBART VARCHAR(10) NOT NULL"
            mySql = Arregla_Sql(mySql)
            Sql(mySql, "", False, True)
            ' sp_bindefault is a SQL Server system procedure. It binds the existing default object
            ' DEF_BLANCO to ART.SUBART, so inserts that leave out the column receive that default
            ' instead of breaking the NOT NULL rule.
            Sql("exec SP_BINDEFAULT DEF_BLANCO,'ART.SUBART'", "", False, True)
        End If

        '-------------------------------------------------------------------------------------
        MiVersion = MiVersionN
        Sql("UPDATE VERSION SET VER = '" & MiVersionN & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & MiVersionN & " actualizada"
        System.Windows.Forms.Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Adds the text column RZS, up to 50 characters, to ETIEAN. The step after it adds TEL to the
    ''' same table.
    ''' </summary>
    Public Sub Version_722_723()
        Dim MiVentanaN As Integer
        Dim MiVersionN As String
        Dim mySql As String
        Dim Sql2 As String
        Dim Coleccion As String
        Dim Ds As DataSet
        Dim Rw As DataRow
        Dim CurTab As Integer
        Dim CurFld As Integer
        Dim TBNom As String
        Dim HuboError As Boolean
        '-------------------------------------------------------------------------------------
        '07.22 A 07.23
        '-------------------------------------------------------------------------------------
        MiVentanaN = Val(Mid(MiVersion, 3, 3)) + 1
        MiVersionN = Mid(MiVersion, 1, 2) & Format(MiVentanaN, "000")
        '-------------------------------------------------------------------------------------
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Call Depura("Actualizando versión " & MiVersion & " a " & MiVersionN & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiVersionN & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If
        '-------------------------------------------------------------------------------------
        mySql = "ALTER TABLE ETIEAN ADD RZS VARCHAR(50)"
        mySql = Arregla_Sql(mySql)
        Sql(mySql, "", False, True)
        '-------------------------------------------------------------------------------------
        MiVersion = MiVersionN
        ' As in every step, this write only happens after the schema change, so the X-marked value
        ' remains if the process stops before reaching it.
        Sql("UPDATE VERSION SET VER = '" & MiVersionN & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & MiVersionN & " actualizada"
        System.Windows.Forms.Application.DoEvents()
    End Sub
End Class
