' Schema upgrade steps for the database behind this form, one method per step, each moving the
' stored version code on by one. Each step reads the shared MiVersion and derives the next code
' from it. It then stamps the VERSION table with an X-prefixed copy of the current code and runs
' its ALTER TABLE statements through Datos.Sql. Finally it writes the new code to both VERSION and
' MiVersion. The next code comes from MiVersion and not from the method's name, so the steps must
' run one after another in ascending order, each after the previous one has updated MiVersion; the
' label Abriendo and the wait cursor show progress meanwhile.
Imports System.Net.Mail
Imports Prinerex.Comun_Publico
Imports Prinerex.Serialcode

Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Adds three text columns to CFP. When Iniciando7 is false, the first statement that raises an
    ''' error leaves the method before VER and MiVersion are updated, so the X-prefixed stamp stays
    ''' in the table.
    ''' </summary>
    Public Sub Version_1087_1088()
        Dim Mili As Integer
        Dim MiNew As String

        Dim Cadena As String
        Dim j As Integer

        Dim wSql As String, wParam As String
        Dim wSqlTXT As Boolean, wSqlIgnoraDuplicidad As Boolean
        ' Characters 3 to 6 of MiVersion hold the numeric part, and the first two are kept as a
        ' prefix. With MiVersion "AB1087", Mid gives "1087", Mili becomes 1088 and MiNew "AB1088".
        ' A non-numeric part makes Val return 0, so Mili is 1. From 9999 the result 10000 formats
        ' to five digits, because "0000" only pads and never truncates.
        Mili = Val(Mid(MiVersion, 3, 4)) + 1
        ' Both operands are strings here, so + concatenates just as & does in the other steps.
        MiNew = Mid(MiVersion, 1, 2) + Format(Mili, "0000")

        '-----------------------------------------------------------------------------------
        Cadena = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        ' VER is overwritten with the current code prefixed by X before any schema change. While
        ' the step runs, or if it stops part way, the stored value is therefore not a plain
        ' version code; the plain new code is written only at the end.
        Datos.Sql(Cadena)
        Depura("Actualizando versión " & MiVersion & " a " & MiNew & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNew & ". Espere..."
        ' DoEvents lets the form repaint the label and cursor before the ALTER statements keep the
        ' UI thread busy.
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        '-----------------------------------------------------------------------------------
        If Iniciando7 Then On Error Resume Next
        ' With Iniciando7 true, the preceding On Error Resume Next skips any error raised from
        ' here on and moves to the next statement. It stays in force until the method returns,
        ' covering the closing VERSION update too. Each statement is passed through Arregla_Sql,
        ' and its result is what Datos.Sql runs.
        wSql = "ALTER TABLE CFP ADD CIFSIICFP VARCHAR(20)" : wSql = Arregla_Sql(wSql)
        Datos.Sql(wSql, , False, True)

        wSql = "ALTER TABLE CFP ADD NOMSIICFP VARCHAR(50)" : wSql = Arregla_Sql(wSql)
        Datos.Sql(wSql, , False, True)

        wSql = "ALTER TABLE CFP ADD CPAISIICFP CHAR(2)" : wSql = Arregla_Sql(wSql)
        Datos.Sql(wSql, , False, True)
        '***********************************************************************************
        MiVersion = MiNew
        ' MiVersion is set first so the next step in the chain starts from MiNew; the UPDATE then
        ' replaces the X-prefixed stamp with the plain new code.
        Cadena = "UPDATE VERSION SET VER = '" & MiNew & "'"
        Datos.Sql(Cadena)
        Abriendo.Text = "Nueva versión " & MiNew & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds a CHAR(1) column and a binary image column to each of CPP and CRP, with the image
    ''' column type chosen per database engine.
    ''' </summary>
    Public Sub Version_1086_1087()

        Dim Mili As Integer

        Dim MiNew As String

        Dim Cadena As String

        Dim j As Integer

        Dim wSql As String, wParam As String
        Dim wSqlTXT As Boolean, wSqlIgnoraDuplicidad As Boolean

        ' Same derivation as in Version_1087_1088: the prefix is kept and the four-digit number
        ' goes up by one, so "AB1086" becomes "AB1087".
        Mili = Val(Mid(MiVersion, 3, 4)) + 1

        MiNew = Mid(MiVersion, 1, 2) & Format(Mili, "0000")


        '-----------------------------------------------------------------------------------

        Cadena = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"

        ' Marks the version row with the X prefix for the duration of the step.
        Datos.Sql(Cadena)

        Depura("Actualizando versión " & MiVersion & " a " & MiNew & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNew & ". Espere..."

        Cursor.Current = Cursors.WaitCursor

        Application.DoEvents()

        '-----------------------------------------------------------------------------------

        If Iniciando7 = True Then

            ' Errors are skipped only during the Iniciando7 pass; otherwise an error propagates to
            ' the caller and neither MiVersion nor VER advances.
            On Error Resume Next

        End If
        '-------------------------------------------------------------------------
        wSql = "ALTER TABLE CPP ADD ISNCPP CHAR(1)" : wSql = Arregla_Sql(wSql)
        Datos.Sql(wSql, , False, True)

        ' The image column is IMAGE when SqlServer is true and OLEOBJECT otherwise. Both branches
        ' still go through Arregla_Sql and the same Datos.Sql arguments.
        If SqlServer Then
            wSql = "ALTER TABLE CPP ADD IMACPP IMAGE" : wSql = Arregla_Sql(wSql)
            Datos.Sql(wSql, , False, True)
        Else
            wSql = "ALTER TABLE CPP ADD IMACPP OLEOBJECT" : wSql = Arregla_Sql(wSql)
            Datos.Sql(wSql, , False, True)
        End If
        '-------------------------------------------------------------------------
        wSql = "ALTER TABLE CRP ADD ISNCRP CHAR(1)" : wSql = Arregla_Sql(wSql)
        Datos.Sql(wSql, , False, True)

        ' Same engine choice for CRP, keeping the two tables' new columns alike.
        If SqlServer Then
            wSql = "ALTER TABLE CRP ADD IMACRP IMAGE" : wSql = Arregla_Sql(wSql)
            Datos.Sql(wSql, , False, True)
        Else
            wSql = "ALTER TABLE CRP ADD IMACRP OLEOBJECT" : wSql = Arregla_Sql(wSql)
            Datos.Sql(wSql, , False, True)
        End If
        '-------------------------------------------------------------------------

        '***********************************************************************************

        MiVersion = MiNew

        ' When errors are being skipped, this UPDATE runs whether or not the ALTERs above
        ' succeeded. VER then advances regardless of which columns were actually created.
        Cadena = "UPDATE VERSION SET VER = '" & MiNew & "'"

        Datos.Sql(Cadena)

        Abriendo.Text = "Nueva versión " & MiNew & " actualizada"

        Application.DoEvents()

    End Sub


    ''' <summary>
    ''' Adds a SMALLDATETIME column and three text columns to CAS. The three text columns have the
    ''' same types and lengths as those Version_1087_1088 adds to CFP.
    ''' </summary>
    Public Sub Version_1085_1086()

        Dim Mili As Integer

        Dim MiNew As String

        Dim Cadena As String

        Dim j As Integer

        Dim wSql As String, wParam As String
        Dim wSqlTXT As Boolean, wSqlIgnoraDuplicidad As Boolean

        Mili = Val(Mid(MiVersion, 3, 4)) + 1

        MiNew = Mid(MiVersion, 1, 2) & Format(Mili, "0000")


        '-----------------------------------------------------------------------------------

        Cadena = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"

        Datos.Sql(Cadena)

        Depura("Actualizando versión " & MiVersion & " a " & MiNew & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNew & ". Espere..."

        Cursor.Current = Cursors.WaitCursor

        Application.DoEvents()

        '-----------------------------------------------------------------------------------

        If Iniciando7 = True Then

            On Error Resume Next

        End If
        '-------------------------------------------------------------------------
        wSql = "ALTER TABLE CAS ADD FECLIQCAS SMALLDATETIME" : wSql = Arregla_Sql(wSql)
        ' The date column is added before the three text columns, but none of the four statements
        ' depends on another, so a failure in one does not stop the rest when errors are skipped.
        Datos.Sql(wSql, , False, True)
        '-------------------------------------------------------------------------
        wSql = "ALTER TABLE CAS ADD CIFSIICAS VARCHAR(20)" : wSql = Arregla_Sql(wSql)
        Datos.Sql(wSql, , False, True)

        wSql = "ALTER TABLE CAS ADD NOMSIICAS VARCHAR(50)" : wSql = Arregla_Sql(wSql)
        Datos.Sql(wSql, , False, True)

        wSql = "ALTER TABLE CAS ADD CPAISIICAS CHAR(2)" : wSql = Arregla_Sql(wSql)
        Datos.Sql(wSql, , False, True)


        '***********************************************************************************

        MiVersion = MiNew

        Cadena = "UPDATE VERSION SET VER = '" & MiNew & "'"

        Datos.Sql(Cadena)

        Abriendo.Text = "Nueva versión " & MiNew & " actualizada"

        Application.DoEvents()

    End Sub
    ''' <summary>
    ''' Adds two CHAR(1) columns to CFA.
    ''' </summary>
    Public Sub Version_1084_1085()

        Dim Mili As Integer

        Dim MiNew As String

        Dim Cadena As String

        Dim j As Integer

        Dim wSql As String, wParam As String
        Dim wSqlTXT As Boolean, wSqlIgnoraDuplicidad As Boolean

        Mili = Val(Mid(MiVersion, 3, 4)) + 1

        MiNew = Mid(MiVersion, 1, 2) & Format(Mili, "0000")


        '-----------------------------------------------------------------------------------

        Cadena = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"

        Datos.Sql(Cadena)

        Depura("Actualizando versión " & MiVersion & " a " & MiNew & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNew & ". Espere..."

        Cursor.Current = Cursors.WaitCursor

        Application.DoEvents()

        '-----------------------------------------------------------------------------------

        If Iniciando7 = True Then

            On Error Resume Next

        End If
        '-------------------------------------------------------------------------
        Cadena = "ALTER TABLE CFA ADD DF3MODCFA CHAR(1)"

        ' Unlike most neighbouring steps, these statements reach Datos.Sql without the Arregla_Sql
        ' pass, and Cadena is reused for them instead of wSql.
        Datos.Sql(Cadena, , False, True)
        '-------------------------------------------------------------------------
        Cadena = "ALTER TABLE CFA ADD DF5MODCFA CHAR(1)"

        Datos.Sql(Cadena, , False, True)
        '-------------------------------------------------------------------------
        '***********************************************************************************

        MiVersion = MiNew

        ' Cadena is reassigned here, so the ALTER text above is no longer needed once it has run.
        Cadena = "UPDATE VERSION SET VER = '" & MiNew & "'"

        Datos.Sql(Cadena)

        Abriendo.Text = "Nueva versión " & MiNew & " actualizada"

        Application.DoEvents()

    End Sub
    ''' <summary>
    ''' Adds seven VARCHAR(50) columns, EFAC01CLI to EFAC07CLI, to CLI. This happens only on SQL
    ''' Server and only when Se_Sustituye_Tabla("CLI") returns False; otherwise this step changes
    ''' nothing but the version code.
    ''' </summary>
    Public Sub Version_1083_1084()

        Dim Mili As Integer

        Dim MiNew As String

        Dim Cadena As String

        Dim j As Integer

        Dim wSql As String, wParam As String
        Dim wSqlTXT As Boolean, wSqlIgnoraDuplicidad As Boolean

        Mili = Val(Mid(MiVersion, 3, 4)) + 1

        MiNew = Mid(MiVersion, 1, 2) & Format(Mili, "0000")


        '-----------------------------------------------------------------------------------

        Cadena = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"

        Datos.Sql(Cadena)

        Depura("Actualizando versión " & MiVersion & " a " & MiNew & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNew & ". Espere..."

        Cursor.Current = Cursors.WaitCursor

        Application.DoEvents()

        '-----------------------------------------------------------------------------------

        If Iniciando7 = True Then

            On Error Resume Next

        End If
        '-------------------------------------------------------------------------
        If SqlServer Then
            ' Both conditions must hold. SqlServer false, or Se_Sustituye_Tabla("CLI") true, skips
            ' all seven columns together.
            If Se_Sustituye_Tabla("CLI") = False Then
                Cadena = "ALTER TABLE CLI ADD EFAC01CLI VARCHAR(50)"
                ' These calls pass only the statement, leaving Datos.Sql's other parameters at
                ' their defaults instead of the (wSql, , False, True) form used elsewhere. The
                ' text is also not passed through Arregla_Sql.
                Datos.Sql(Cadena)

                Cadena = "ALTER TABLE CLI ADD EFAC02CLI VARCHAR(50)"
                Datos.Sql(Cadena)

                Cadena = "ALTER TABLE CLI ADD EFAC03CLI VARCHAR(50)"
                Datos.Sql(Cadena)

                Cadena = "ALTER TABLE CLI ADD EFAC04CLI VARCHAR(50)"
                Datos.Sql(Cadena)

                Cadena = "ALTER TABLE CLI ADD EFAC05CLI VARCHAR(50)"
                Datos.Sql(Cadena)

                Cadena = "ALTER TABLE CLI ADD EFAC06CLI VARCHAR(50)"
                Datos.Sql(Cadena)

                Cadena = "ALTER TABLE CLI ADD EFAC07CLI VARCHAR(50)"
                Datos.Sql(Cadena)
            End If
        End If


        '***********************************************************************************

        MiVersion = MiNew

        Cadena = "UPDATE VERSION SET VER = '" & MiNew & "'"

        Datos.Sql(Cadena)

        Abriendo.Text = "Nueva versión " & MiNew & " actualizada"

        Application.DoEvents()

    End Sub
    ''' <summary>
    ''' Adds the F_PIEZDAC column to DAC and its entry under LIS.M-CAC-FRUT.DAC. This runs only when
    ''' Sustituye_Pantalla("M-CAC") returns "M-CAC-FRUT" and the column is not there yet.
    ''' </summary>
    Public Sub Version_1082_1083()

        Dim Mili As Integer

        Dim MiNew As String

        Dim Cadena As String

        Dim j As Integer

        Dim wSql As String, wParam As String
        Dim wSqlTXT As Boolean, wSqlIgnoraDuplicidad As Boolean

        Mili = Val(Mid(MiVersion, 3, 4)) + 1

        MiNew = Mid(MiVersion, 1, 2) & Format(Mili, "0000")


        '-----------------------------------------------------------------------------------

        Cadena = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"

        Datos.Sql(Cadena)

        Depura("Actualizando versión " & MiVersion & " a " & MiNew & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNew & ". Espere..."

        Cursor.Current = Cursors.WaitCursor

        Application.DoEvents()

        '-----------------------------------------------------------------------------------

        If Iniciando7 = True Then

            On Error Resume Next

        End If
        '-------------------------------------------------------------------------
        If Sustituye_Pantalla("M-CAC") = "M-CAC-FRUT" Then
            Dim dtsDatos As DataSet
            Dim wSqlDAC As String
            ' WHERE 1=0 returns no rows but still fills the returned table's column collection,
            ' which is all the existence check below reads.
            wSqlDAC = "SELECT * FROM DAC WHERE 1=0"
            dtsDatos = Datos.Sel(wSqlDAC)
            ' IndexOf returns -1 only when F_PIEZDAC is absent. A second run finds the column and
            ' skips both the list entry and the ALTER, so neither is duplicated.
            If dtsDatos.Tables(0).Columns.IndexOf("F_PIEZDAC") = -1 Then
                ' The list entry is added before the column is created, and both sit inside the
                ' same check.
                Añade_lista("LIS.M-CAC-FRUT.DAC", "F_PIEZDAC", "N.Piezas", "40")
                Cadena = "ALTER TABLE DAC ADD F_PIEZDAC DECIMAL(19,6)"
                Datos.Sql(Cadena, , False, True)
                '-------------------------------------------------------------------------
            End If
        End If




        '***********************************************************************************

        MiVersion = MiNew

        Cadena = "UPDATE VERSION SET VER = '" & MiNew & "'"

        Datos.Sql(Cadena)

        Abriendo.Text = "Nueva versión " & MiNew & " actualizada"

        Application.DoEvents()

    End Sub
    ''' <summary>
    ''' Adds two INTEGER columns to CMO and a VARCHAR(50) column to ALM.
    ''' </summary>
    Public Sub Version_1081_1082()

        Dim Mili As Integer

        Dim MiNew As String

        Dim Cadena As String

        Dim j As Integer

        Dim wSql As String, wParam As String
        Dim wSqlTXT As Boolean, wSqlIgnoraDuplicidad As Boolean

        Mili = Val(Mid(MiVersion, 3, 4)) + 1

        MiNew = Mid(MiVersion, 1, 2) & Format(Mili, "0000")


        '-----------------------------------------------------------------------------------

        Cadena = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"

        Datos.Sql(Cadena)

        Depura("Actualizando versión " & MiVersion & " a " & MiNew & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNew & ". Espere..."

        Cursor.Current = Cursors.WaitCursor

        Application.DoEvents()

        '-----------------------------------------------------------------------------------

        If Iniciando7 = True Then

            On Error Resume Next

        End If
        '-------------------------------------------------------------------------
        wSql = "ALTER TABLE CMO ADD AORCMO INTEGER" : wSql = Arregla_Sql(wSql)
        ' Each statement is independent; the order of the three only matters for which runs first
        ' if errors are raised.
        Datos.Sql(wSql, , False, True)

        wSql = "ALTER TABLE CMO ADD ADECMO INTEGER" : wSql = Arregla_Sql(wSql)
        Datos.Sql(wSql, , False, True)
        '-------------------------------------------------------------------------
        wSql = "ALTER TABLE ALM ADD EMAALM VARCHAR(50)" : wSql = Arregla_Sql(wSql)
        Datos.Sql(wSql, , False, True)

        '-------------------------------------------------------------------------
        '***********************************************************************************

        MiVersion = MiNew

        Cadena = "UPDATE VERSION SET VER = '" & MiNew & "'"

        Datos.Sql(Cadena)

        Abriendo.Text = "Nueva versión " & MiNew & " actualizada"

        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' On SQL Server only, adds twenty INTEGER columns, ALM01MODE to ALM20MODE, to MODE. It then
    ''' calls Version8.Views when MODE holds at least ten rows; on any other engine only the version
    ''' code changes.
    ''' </summary>
    Public Sub Version_1080_1081()

        Dim Mili As Integer

        Dim MiNew As String

        Dim Cadena As String

        Dim j As Integer

        Dim wSql As String, wParam As String
        Dim wSqlTXT As Boolean, wSqlIgnoraDuplicidad As Boolean

        Mili = Val(Mid(MiVersion, 3, 4)) + 1

        MiNew = Mid(MiVersion, 1, 2) & Format(Mili, "0000")


        '-----------------------------------------------------------------------------------

        Cadena = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"

        Datos.Sql(Cadena)

        Depura("Actualizando versión " & MiVersion & " a " & MiNew & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNew & ". Espere..."

        Cursor.Current = Cursors.WaitCursor

        Application.DoEvents()

        '-----------------------------------------------------------------------------------

        If Iniciando7 = True Then

            On Error Resume Next

        End If
        '-------------------------------------------------------------------------
        If SqlServer Then
            ' NOT NULL with DEFAULT 0 lets SQL Server add the column to a table that already has
            ' rows, giving each existing row 0.
            wSql = "ALTER TABLE MODE ADD ALM01MODE INTEGER NOT NULL DEFAULT 0"
            wSql = Arregla_Sql(wSql)
            Datos.Sql(wSql, , False, True)

            wSql = "ALTER TABLE MODE ADD ALM02MODE INTEGER NOT NULL DEFAULT 0"
            wSql = Arregla_Sql(wSql)
            Datos.Sql(wSql, , False, True)

            wSql = "ALTER TABLE MODE ADD ALM03MODE INTEGER NOT NULL DEFAULT 0"
            wSql = Arregla_Sql(wSql)
            Datos.Sql(wSql, , False, True)

            wSql = "ALTER TABLE MODE ADD ALM04MODE INTEGER NOT NULL DEFAULT 0"
            wSql = Arregla_Sql(wSql)
            Datos.Sql(wSql, , False, True)

            wSql = "ALTER TABLE MODE ADD ALM05MODE INTEGER NOT NULL DEFAULT 0"
            wSql = Arregla_Sql(wSql)
            Datos.Sql(wSql, , False, True)

            wSql = "ALTER TABLE MODE ADD ALM06MODE INTEGER NOT NULL DEFAULT 0"
            wSql = Arregla_Sql(wSql)
            Datos.Sql(wSql, , False, True)

            wSql = "ALTER TABLE MODE ADD ALM07MODE INTEGER NOT NULL DEFAULT 0"
            wSql = Arregla_Sql(wSql)
            Datos.Sql(wSql, , False, True)

            wSql = "ALTER TABLE MODE ADD ALM08MODE INTEGER NOT NULL DEFAULT 0"
            wSql = Arregla_Sql(wSql)
            Datos.Sql(wSql, , False, True)

            wSql = "ALTER TABLE MODE ADD ALM09MODE INTEGER NOT NULL DEFAULT 0"
            wSql = Arregla_Sql(wSql)
            Datos.Sql(wSql, , False, True)

            wSql = "ALTER TABLE MODE ADD ALM10MODE INTEGER NOT NULL DEFAULT 0"
            wSql = Arregla_Sql(wSql)
            Datos.Sql(wSql, , False, True)

            wSql = "ALTER TABLE MODE ADD ALM11MODE INTEGER NOT NULL DEFAULT 0"
            wSql = Arregla_Sql(wSql)
            Datos.Sql(wSql, , False, True)

            wSql = "ALTER TABLE MODE ADD ALM12MODE INTEGER NOT NULL DEFAULT 0"
            wSql = Arregla_Sql(wSql)
            Datos.Sql(wSql, , False, True)

            wSql = "ALTER TABLE MODE ADD ALM13MODE INTEGER NOT NULL DEFAULT 0"
            wSql = Arregla_Sql(wSql)
            Datos.Sql(wSql, , False, True)

            wSql = "ALTER TABLE MODE ADD ALM14MODE INTEGER NOT NULL DEFAULT 0"
            wSql = Arregla_Sql(wSql)
            Datos.Sql(wSql, , False, True)

            wSql = "ALTER TABLE MODE ADD ALM15MODE INTEGER NOT NULL DEFAULT 0"
            wSql = Arregla_Sql(wSql)
            Datos.Sql(wSql, , False, True)

            wSql = "ALTER TABLE MODE ADD ALM16MODE INTEGER NOT NULL DEFAULT 0"
            wSql = Arregla_Sql(wSql)
            Datos.Sql(wSql, , False, True)

            wSql = "ALTER TABLE MODE ADD ALM17MODE INTEGER NOT NULL DEFAULT 0"
            wSql = Arregla_Sql(wSql)
            Datos.Sql(wSql, , False, True)

            wSql = "ALTER TABLE MODE ADD ALM18MODE INTEGER NOT NULL DEFAULT 0"
            wSql = Arregla_Sql(wSql)
            Datos.Sql(wSql, , False, True)

            wSql = "ALTER TABLE MODE ADD ALM19MODE INTEGER NOT NULL DEFAULT 0"
            wSql = Arregla_Sql(wSql)
            Datos.Sql(wSql, , False, True)

            wSql = "ALTER TABLE MODE ADD ALM20MODE INTEGER NOT NULL DEFAULT 0"
            wSql = Arregla_Sql(wSql)
            Datos.Sql(wSql, , False, True)

            ' dtsDatos and wSqlPos are declared inside the If block, so they exist only on the SQL
            ' Server path.
            Dim dtsDatos As DataSet, wSqlPos As String
            ' TOP 10 returns at most ten codes, which is enough to test the threshold without
            ' reading the whole table.
            wSqlPos = "SELECT TOP 10 CODMODE FROM MODE"
            dtsDatos = Datos.Sel(wSqlPos)
            ' Count > 9 holds only when ten rows came back. A MODE table with 25 rows yields 10
            ' and the call runs; one with 9 rows yields 9 and it is skipped.
            If dtsDatos.Tables(0).Rows.Count > 9 Then
                Call Version8.Views()
            End If
        End If
        '-------------------------------------------------------------------------

        '***********************************************************************************

        MiVersion = MiNew

        Cadena = "UPDATE VERSION SET VER = '" & MiNew & "'"

        Datos.Sql(Cadena)

        Abriendo.Text = "Nueva versión " & MiNew & " actualizada"

        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Adds an INTEGER column to each of HCLI and HPRO and a VARCHAR(50) column to USU.
    ''' </summary>
    Public Sub Version_1079_1080()

        Dim Mili As Integer

        Dim MiNew As String

        Dim Cadena As String

        Dim j As Integer

        Dim wSql As String, wParam As String
        Dim wSqlTXT As Boolean, wSqlIgnoraDuplicidad As Boolean

        Mili = Val(Mid(MiVersion, 3, 4)) + 1

        MiNew = Mid(MiVersion, 1, 2) & Format(Mili, "0000")


        '-----------------------------------------------------------------------------------

        Cadena = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"

        Datos.Sql(Cadena)

        Depura("Actualizando versión " & MiVersion & " a " & MiNew & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNew & ". Espere..."

        Cursor.Current = Cursors.WaitCursor

        Application.DoEvents()

        '-----------------------------------------------------------------------------------

        If Iniciando7 = True Then

            On Error Resume Next

        End If
        '-------------------------------------------------------------------------
        wSql = "ALTER TABLE HCLI ADD OPEHCLI INTEGER"
        ' The statement is built and passed through Arregla_Sql on separate lines; the text run is
        ' the same as with the one-line form in the other steps.
        wSql = Arregla_Sql(wSql)
        Datos.Sql(wSql, , False, True)

        wSql = "ALTER TABLE HPRO ADD OPEHPRO INTEGER"
        wSql = Arregla_Sql(wSql)
        Datos.Sql(wSql, , False, True)
        '-------------------------------------------------------------------------
        wSql = "ALTER TABLE USU ADD EMAUSU VARCHAR(50)"
        wSql = Arregla_Sql(wSql)
        Datos.Sql(wSql, , False, True)
        '-------------------------------------------------------------------------

        '***********************************************************************************

        MiVersion = MiNew

        ' As in every step, MiVersion and VER are updated only after all of this step's ALTER
        ' statements have been attempted.
        Cadena = "UPDATE VERSION SET VER = '" & MiNew & "'"

        Datos.Sql(Cadena)

        Abriendo.Text = "Nueva versión " & MiNew & " actualizada"

        Application.DoEvents()

    End Sub
End Class
