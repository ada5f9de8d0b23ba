' Upgrades the database schema one step at a time, each Version_ sub moving the stored version
' number forward by exactly one. Every sub runs the same sequence: it derives the next number from
' MiVersion, stamps the VERSION table with the old number prefixed by X, runs its own ALTER,
' CREATE, INSERT or UPDATE statements through Datos.Sql, and then writes the new number to
' MiVersion and to VERSION. No sub checks MiVersion against its own name, so the subs must run in
' ascending order, each one after the previous has finished. Progress is shown on the Abriendo
' control and passed to Depura along with Glo_Catalogo.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Security.Cryptography
Imports System.Management
Imports System.Security.Cryptography.X509Certificates
Imports System.Net.Security
Imports System.ServiceProcess
Imports System.Xml.XPath
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports Microsoft.Win32


Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Adds the ADMUSU column to USU and the ORDCFGLIS column to CFGLIS. The version bookkeeping
    ''' around those two statements is the same in every sub below.
    ''' </summary>
    Sub Version_688_689()
        Dim MiVersonN As String
        Dim Sql As String
        Dim Aux2 As Integer
        ' Reads three characters from position 3 as a number and adds one. For example, MiVersion
        ' "01688" gives Val("688") + 1 = 689. Val returns 0 for text that doesn't start with a
        ' number, so an unexpected format yields 1.
        Aux2 = Val(Mid(MiVersion, 3, 3)) + 1
        ' Keeps the first two characters and pads the number to three digits, so 689 gives "01689"
        ' and 7 gives "01007". At 999 the result has four digits, so "01999" becomes "011000".
        MiVersonN = Mid(MiVersion, 1, 2) & Format(Aux2, "000")
        ' Stores the old number with an X in front before any schema change. Until the final
        ' UPDATE rewrites it, the row reads, for example, "X01688", so a run that stops partway
        ' leaves this marker rather than either plain number. This statement runs before On Error
        ' Resume Next, so an error here is not suppressed.
        Sql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(Sql, "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiVersonN & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiVersonN & ". Espere..."
        ' The wait cursor and DoEvents let the form repaint the new label before the slower
        ' statements run.
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()


        ' When Iniciando7 is set, any statement that raises an error from here on is skipped and
        ' execution moves to the next one, so the version still advances. Without it, the first
        ' error leaves the sub before MiVersion and VERSION are updated, and the X marker stays in
        ' place.
        If Iniciando7 Then On Error Resume Next

        Sql = Arregla_Sql("ALTER TABLE USU ADD ADMUSU CHAR(1)")
        Datos.Sql(Sql, "", False, True)

        Sql = Arregla_Sql("ALTER TABLE CFGLIS ADD ORDCFGLIS INTEGER")
        Datos.Sql(Sql, "", False, True)

        ' Updating the shared MiVersion is what lets the next sub in the chain compute the
        ' following number, for example 690 from 689.
        MiVersion = MiVersonN

        ' Replaces the X marker with the plain new number, which marks this step as complete.
        Sql = "UPDATE VERSION SET VER = '" & MiVersonN & "'"
        Datos.Sql(Sql, "", False, True)
        Abriendo.Text = "Nueva versión " & MiVersonN & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds the matching DPTO and CENT columns to both CLI and DIE, adds EDIALBCLI to CLI, and adds
    ''' two columns to DPL.
    ''' </summary>
    Sub Version_687_688()
        Dim MiVersonN As String
        Dim Sql As String
        Dim Aux2 As Integer
        Aux2 = Val(Mid(MiVersion, 3, 3)) + 1
        MiVersonN = Mid(MiVersion, 1, 2) & Format(Aux2, "000")
        Sql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(Sql, "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiVersonN & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiVersonN & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()


        If Iniciando7 Then On Error Resume Next

        Sql = Arregla_Sql("ALTER TABLE CLI ADD EDIALBCLI CHAR(1)")
        Datos.Sql(Sql, "", False, True)

        Sql = Arregla_Sql("ALTER TABLE CLI ADD DPTOCLI VARCHAR(10)")
        Datos.Sql(Sql, "", False, True)

        Sql = Arregla_Sql("ALTER TABLE DIE ADD DPTODIE VARCHAR(10)")
        Datos.Sql(Sql, "", False, True)

        Sql = Arregla_Sql("ALTER TABLE CLI ADD CENTCLI VARCHAR(10)")
        Datos.Sql(Sql, "", False, True)

        Sql = Arregla_Sql("ALTER TABLE DIE ADD CENTDIE VARCHAR(10)")
        Datos.Sql(Sql, "", False, True)


        ' IDEMBDPL and SSCCDPL are added last, so under Iniciando7 a failure on the earlier CLI
        ' and DIE statements still lets them run.
        Sql = Arregla_Sql("ALTER TABLE DPL ADD IDEMBDPL INTEGER")
        Datos.Sql(Sql, "", False, True)

        Sql = Arregla_Sql("ALTER TABLE DPL ADD SSCCDPL VARCHAR(20)")
        Datos.Sql(Sql, "", False, True)

        MiVersion = MiVersonN

        Sql = "UPDATE VERSION SET VER = '" & MiVersonN & "'"
        Datos.Sql(Sql, "", False, True)
        Abriendo.Text = "Nueva versión " & MiVersonN & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Changes the type of RETOPE, the column that Version_685_686 adds, so this sub expects that
    ''' step to have run first.
    ''' </summary>
    Sub Version_686_687()
        Dim MiVersonN As String
        Dim Sql As String
        Dim Aux2 As Integer
        Aux2 = Val(Mid(MiVersion, 3, 3)) + 1
        MiVersonN = Mid(MiVersion, 1, 2) & Format(Aux2, "000")
        Sql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(Sql, "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiVersonN & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiVersonN & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()


        If Iniciando7 Then On Error Resume Next

        Sql = Arregla_Sql("ALTER TABLE OPE ALTER COLUMN RETOPE DECIMAL")
        Datos.Sql(Sql, "", False, True)

        MiVersion = MiVersonN

        Sql = "UPDATE VERSION SET VER = '" & MiVersonN & "'"
        Datos.Sql(Sql, "", False, True)
        Abriendo.Text = "Nueva versión " & MiVersonN & " actualizada"
        Application.DoEvents()
    End Sub


    ''' <summary>
    ''' Adds CLITEMB to TEMB, the table that Version_684_685 creates, and adds RETOPE to OPE with a
    ''' definition that differs by database engine.
    ''' </summary>
    Sub Version_685_686()
        Dim MiVersonN As String
        Dim Sql As String
        Dim Aux2 As Integer
        Aux2 = Val(Mid(MiVersion, 3, 3)) + 1
        MiVersonN = Mid(MiVersion, 1, 2) & Format(Aux2, "000")
        Sql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(Sql, "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiVersonN & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiVersonN & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()


        If Iniciando7 Then On Error Resume Next

        Sql = Arregla_Sql("ALTER TABLE TEMB ADD CLITEMB VARCHAR(20)")
        Datos.Sql(Sql, "", False, True)


        ' On SQL Server the column is declared NOT NULL DEFAULT 0, which fills existing OPE rows
        ' with 0. The other branch declares it with neither clause.
        If SqlServer Then
            Sql = Arregla_Sql("ALTER TABLE OPE ADD RETOPE DECIMAL NOT NULL DEFAULT 0")
            Datos.Sql(Sql, "", False, True)
        Else
            Sql = Arregla_Sql("ALTER TABLE OPE ADD RETOPE DECIMAL")
            Datos.Sql(Sql, "", False, True)
        End If

        MiVersion = MiVersonN

        Sql = "UPDATE VERSION SET VER = '" & MiVersonN & "'"
        Datos.Sql(Sql, "", False, True)
        Abriendo.Text = "Nueva versión " & MiVersonN & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Creates the TEMB lookup table with its key and two starting rows, and adds a TEMB code
    ''' column to CAC and to DPL.
    ''' </summary>
    Sub Version_684_685()
        Dim MiVersonN As String
        Dim Sql As String

        Dim Aux2 As Integer
        Aux2 = Val(Mid(MiVersion, 3, 3)) + 1
        MiVersonN = Mid(MiVersion, 1, 2) & Format(Aux2, "000")
        Sql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(Sql, "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiVersonN & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiVersonN & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()


        If Iniciando7 Then On Error Resume Next

        Sql = Arregla_Sql("ALTER TABLE ETI ADD MODETI CHAR(1)")
        Datos.Sql(Sql, "", False, True)


        ' On SQL Server the CAC column defaults to '1', the same code as the first TEMB row
        ' inserted below. The other branch gives it no default.
        If SqlServer Then
            Sql = Arregla_Sql("ALTER TABLE CAC ADD TEMBCAC CHAR(1) NOT NULL DEFAULT '1'")
            Datos.Sql(Sql, "", False, True)
        Else
            Sql = Arregla_Sql("ALTER TABLE CAC ADD TEMBCAC CHAR(1)")
            Datos.Sql(Sql, "", False, True)
        End If

        Sql = "CREATE TABLE TEMB(CODTEMB CHAR(1) NOT NULL,DESTEMB VARCHAR(30) NOT NULL,OBSTEMB MEMO)"
        If Not SqlServer Then Sql = Replace(Sql, "DEFAULT (0)", "")
        Sql = Arregla_Sql(Sql)
        Datos.Sql(Sql, "", False, True)

        ' The key on CODTEMB is a clustered primary key on SQL Server and a unique index
        ' elsewhere. Either way, codes must be distinct, which is why the inserts use '1' and 'N'.
        ' Running the inserts a second time would fail on the duplicate key and is skipped only
        ' under Iniciando7.
        If SqlServer Then
            Sql = "ALTER TABLE [TEMB] WITH NOCHECK ADD CONSTRAINT [I_TEMB] PRIMARY KEY CLUSTERED ([CODTEMB]) ON [PRIMARY]"
            Datos.Sql(Sql, "", False, True)
        Else
            Sql = "CREATE UNIQUE INDEX [I_TEMB] ON [TEMB]([CODTEMB])"
            Datos.Sql(Sql, "", False, True)
        End If
        ' The VALUES list is positional, so it relies on the column order CODTEMB, DESTEMB,
        ' OBSTEMB from the CREATE TABLE above.
        Sql = "INSERT INTO TEMB VALUES ('1','1 BULTO','')"
        Datos.Sql(Sql, "", False, True)

        Sql = "INSERT INTO TEMB VALUES ('N','NORMAL','EMBALAJE HABITUAL 1 BULTO')"
        Datos.Sql(Sql, "", False, True)


        ' TEMBDPL is a single character, the same width as CODTEMB.
        Sql = Arregla_Sql("ALTER TABLE DPL ADD TEMBDPL CHAR(1)")
        Datos.Sql(Sql, "", False, True)

        MiVersion = MiVersonN

        Sql = "UPDATE VERSION SET VER = '" & MiVersonN & "'"
        Datos.Sql(Sql, "", False, True)
        Abriendo.Text = "Nueva versión " & MiVersonN & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Sets the three justification columns in RE1, COB and PAG to VARCHAR(30).
    ''' </summary>
    Sub Version_683_684()
        Dim MiVersonN As String
        Dim Sql As String
        Dim Aux2 As Integer
        Aux2 = Val(Mid(MiVersion, 3, 3)) + 1
        MiVersonN = Mid(MiVersion, 1, 2) & Format(Aux2, "000")
        Sql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(Sql, "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiVersonN & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiVersonN & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()


        If Iniciando7 Then On Error Resume Next

        Sql = Arregla_Sql("ALTER TABLE RE1 ALTER COLUMN JUSRE1 VARCHAR(30)")
        Datos.Sql(Sql, "", False, True)

        Sql = Arregla_Sql("ALTER TABLE COB ALTER COLUMN JUSCOB VARCHAR(30)")
        Datos.Sql(Sql, "", False, True)

        Sql = Arregla_Sql("ALTER TABLE PAG ALTER COLUMN JUSPAG VARCHAR(30)")
        Datos.Sql(Sql, "", False, True)

        MiVersion = MiVersonN

        Sql = "UPDATE VERSION SET VER = '" & MiVersonN & "'"
        Datos.Sql(Sql, "", False, True)
        Abriendo.Text = "Nueva versión " & MiVersonN & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds the same three DECIMAL columns (weight, boxes and units per box by their prefixes) to
    ''' both DEN and DRR.
    ''' </summary>
    Sub Version_682_683()
        Dim MiVersonN As String
        Dim Sql As String
        Dim Aux2 As Integer
        Aux2 = Val(Mid(MiVersion, 3, 3)) + 1
        MiVersonN = Mid(MiVersion, 1, 2) & Format(Aux2, "000")
        Sql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(Sql, "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiVersonN & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiVersonN & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()


        If Iniciando7 Then On Error Resume Next

        ' The DEN and DRR statements are independent, so under Iniciando7 one failing does not
        ' stop the others.
        Sql = Arregla_Sql("ALTER TABLE DEN ADD PESDEN DECIMAL")
        Datos.Sql(Sql, "", False, True)

        Sql = Arregla_Sql("ALTER TABLE DEN ADD CAJDEN DECIMAL")
        Datos.Sql(Sql, "", False, True)

        Sql = Arregla_Sql("ALTER TABLE DEN ADD UNICAJDEN DECIMAL")
        Datos.Sql(Sql, "", False, True)


        Sql = Arregla_Sql("ALTER TABLE DRR ADD PESDRR DECIMAL")
        Datos.Sql(Sql, "", False, True)

        Sql = Arregla_Sql("ALTER TABLE DRR ADD CAJDRR DECIMAL")
        Datos.Sql(Sql, "", False, True)

        Sql = Arregla_Sql("ALTER TABLE DRR ADD UNICAJDRR DECIMAL")
        Datos.Sql(Sql, "", False, True)

        MiVersion = MiVersonN

        Sql = "UPDATE VERSION SET VER = '" & MiVersonN & "'"
        Datos.Sql(Sql, "", False, True)
        Abriendo.Text = "Nueva versión " & MiVersonN & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds one parameter row instead of changing the schema.
    ''' </summary>
    Sub Version_681_682()
        Dim MiVersonN As String
        Dim Sql As String
        Dim Aux2 As Integer
        Aux2 = Val(Mid(MiVersion, 3, 3)) + 1
        MiVersonN = Mid(MiVersion, 1, 2) & Format(Aux2, "000")
        Sql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(Sql, "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiVersonN & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiVersonN & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()


        If Iniciando7 Then On Error Resume Next

        ' Seeds the new EFECOB parameter, user XTODOS and category CAR, with the current value of
        ' parameter EFE. Apostrophes in that value are doubled so they don't end the SQL string
        ' literal. This is a one-time copy, and nothing here keeps the two parameters in step
        ' afterwards.
        Sql = "INSERT INTO PAR ( USUPAR, CODPAR, NOMPAR, VALPAR,CATPAR ) " &
              "VALUES ( 'XTODOS', 'EFECOB','Diversifica Cartera de Efectos en talones/pagarés de clientes','" & Replace(Par("EFE"), "'", "''") & "','CAR')"

        ' If an EFECOB row already exists and the table rejects the duplicate, the insert is
        ' skipped only when Iniciando7 is set.
        Datos.Sql(Sql, "", False, True)

        MiVersion = MiVersonN

        Sql = "UPDATE VERSION SET VER = '" & MiVersonN & "'"
        Datos.Sql(Sql, "", False, True)
        Abriendo.Text = "Nueva versión " & MiVersonN & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Sets ARTETX in ETX to VARCHAR(30).
    ''' </summary>
    Sub Version_680_681()
        Dim MiVersonN As String
        Dim Sql As String
        Dim Aux2 As Integer
        Aux2 = Val(Mid(MiVersion, 3, 3)) + 1
        MiVersonN = Mid(MiVersion, 1, 2) & Format(Aux2, "000")
        Sql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(Sql, "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiVersonN & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiVersonN & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()


        If Iniciando7 Then On Error Resume Next

        Sql = "ALTER TABLE ETX ALTER COLUMN ARTETX VARCHAR(30)"
        Datos.Sql(Sql, "", False, True)


        MiVersion = MiVersonN

        Sql = "UPDATE VERSION SET VER = '" & MiVersonN & "'"
        Datos.Sql(Sql, "", False, True)
        Abriendo.Text = "Nueva versión " & MiVersonN & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds the single-character EMAFACAGE column to AGE.
    ''' </summary>
    Sub Version_679_680()
        Dim MiVersonN As String
        Dim Sql As String
        Dim Aux2 As Integer
        Aux2 = Val(Mid(MiVersion, 3, 3)) + 1
        MiVersonN = Mid(MiVersion, 1, 2) & Format(Aux2, "000")
        Sql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(Sql, "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiVersonN & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiVersonN & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()


        If Iniciando7 Then On Error Resume Next
        Sql = Arregla_Sql("ALTER TABLE AGE ADD EMAFACAGE CHAR(1)")
        Datos.Sql(Sql, "", False, True)

        MiVersion = MiVersonN

        Sql = "UPDATE VERSION SET VER = '" & MiVersonN & "'"
        Datos.Sql(Sql, "", False, True)
        Abriendo.Text = "Nueva versión " & MiVersonN & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Creates the EST table with a three-character code and a 50-character name.
    ''' </summary>
    Sub Version_678_679()
        Dim MiVersonN As String
        Dim Sql As String
        Dim Aux2 As Integer
        Aux2 = Val(Mid(MiVersion, 3, 3)) + 1
        MiVersonN = Mid(MiVersion, 1, 2) & Format(Aux2, "000")
        Sql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(Sql, "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiVersonN & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiVersonN & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()


        If Iniciando7 Then On Error Resume Next

        Sql = "CREATE TABLE EST(CODEST CHAR(3) NOT NULL,NOMEST VARCHAR(50) NOT NULL,OBSEST MEMO)"
        If Not SqlServer Then Sql = Replace(Sql, "DEFAULT (0)", "")
        Sql = Arregla_Sql(Sql)
        Datos.Sql(Sql, "", False, True)


        ' As with TEMB, the key on CODEST is a clustered primary key on SQL Server and a unique
        ' index on other engines. No rows are inserted.
        If SqlServer Then
            Sql = "ALTER TABLE [EST] WITH NOCHECK ADD CONSTRAINT [I_EST] PRIMARY KEY CLUSTERED ([CODEST]) ON [PRIMARY]"
            Datos.Sql(Sql, "", False, True)
        Else
            Sql = "CREATE UNIQUE INDEX [I_EST] ON [EST]([CODEST])"
            Datos.Sql(Sql, "", False, True)
        End If

        MiVersion = MiVersonN

        Sql = "UPDATE VERSION SET VER = '" & MiVersonN & "'"
        Datos.Sql(Sql, "", False, True)
        Abriendo.Text = "Nueva versión " & MiVersonN & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Repairs date ranges in CLN on SQL Server. On other engines this step only advances the
    ''' version number.
    ''' </summary>
    Sub Version_677_678()
        Dim MiVersonN As String
        Dim Sql As String
        Dim Aux2 As Integer
        Aux2 = Val(Mid(MiVersion, 3, 3)) + 1
        MiVersonN = Mid(MiVersion, 1, 2) & Format(Aux2, "000")
        Sql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(Sql, "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiVersonN & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiVersonN & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()


        If Iniciando7 Then On Error Resume Next
        ' ISDATE is a SQL Server function, so the statement runs only in this branch.
        If SqlServer Then
            ' ISDATE returns 0 when a value is not a valid date. Only rows where NETCLN is nonzero
            ' and both bounds are invalid get the fixed range, and a row with one valid bound is
            ' left unchanged.
            Sql = "UPDATE CLN SET FEICLN = '01/01/1900', FEFCLN = '31/12/2100' " &
                    "WHERE NETCLN <> 0 AND ISDATE(FEICLN) = 0 AND ISDATE(FEFCLN) = 0"
            Datos.Sql(Sql, "", False, True)
        End If

        MiVersion = MiVersonN

        Sql = "UPDATE VERSION SET VER = '" & MiVersonN & "'"
        Datos.Sql(Sql, "", False, True)
        Abriendo.Text = "Nueva versión " & MiVersonN & " actualizada"
        Application.DoEvents()
    End Sub
End Class
