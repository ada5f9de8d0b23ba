' Each Version_ method here upgrades the database schema by exactly one version step, and all of
' them follow the same pattern. The method computes the next version number from the shared
' MiVersion field. It writes an "X"-prefixed marker into VERSION while the step runs and shows
' progress on the Abriendo label. It then runs its DDL or data statements through Datos.Sql, and
' finally stores the new number in both MiVersion and VERSION. Because each step derives its
' target from the MiVersion value left by the previous step, the steps must be called one after
' another in ascending order. Only Version_764_765 moves data as well as changing the schema: it
' turns several scale-related PAR parameters into rows of a new BAL table.
Imports Prinerex.Datos
Imports System.Data.SqlClient
Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

    Sub Version_764_765()
        Dim Cual As String
        Dim Sql, Ex As String
        Dim Donde As String
        Dim U1 As Integer
        Dim S As String
        ' The target version keeps the first two characters and increments the three characters
        ' after them, padded back to three digits. For example, MiVersion "07764" gives Val("764")
        ' + 1 = 765 and Cual "07765"; the characters from position 6 onward are dropped.
        U1 = Val(Mid(MiVersion, 3, 3)) + 1
        Cual = Mid(MiVersion, 1, 2) & Format(U1, "000")
        ' Until the final UPDATE below replaces it, VERSION holds "X" plus the old version, so a
        ' step that stops partway leaves that marker instead of a valid version.
        Sql = "UPDATE VERSION SET VER = '" & "X" & MiVersion & "'"
        Donde = ""
        Datos.Sql(Sql, Donde, False, True)
        Depura("Actualizando versión " & MiVersion & " a " & Cual & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Cual & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            ' On Error Resume Next
        End If

        ' BALANZAS: TENEMOS UN PARAMETRO CON UN FARRAGO DE TEXTOS PARA GRABAR
        ' LOS CAPTURAMOS Y HACEMOS UNA TALBA SEPARADA A SER POSIBLE

        Sql = "CREATE TABLE BAL ( CODBAL VARCHAR(10) NOT NULL ,  " &
          "DESBAL VARCHAR(50) ,  " &
          "ACTBAL CHAR(1) ,  " &
          "ALMBAL INTEGER ,  " &
          "PVPBAL CHAR(1) ,  " &
          "DNSBAL VARCHAR(20) ,  " &
          "PUEBAL VARCHAR(5) ,  " &
          "OPEBAL VARCHAR(65) ,  " &
          "FUEBAL DATE ,  " &
          "HUEBAL DECIMAL ,  " &
          "DUEBAL MEMO ,  " &
          "FURBAL DATE ,  " &
          "HURBAL DECIMAL ,  " &
          "DURBAL MEMO ,  " &
          "OBSBAL MEMO )"
        ' Only the CREATE TABLE text goes through Arregla_Sql. The key statements below are
        ' written separately for each engine and run as they are.
        Ex = Arregla_Sql(Sql)
        Datos.Sql(Ex, "", False, True)
        ' SQL Server gets a clustered primary key on CODBAL; any other engine gets a unique index
        ' with the same name, so either way CODBAL cannot repeat.
        If SqlServer Then
            Sql = "ALTER TABLE [BAL] WITH NOCHECK ADD CONSTRAINT [I_BAL] PRIMARY KEY CLUSTERED ([CODBAL]) ON [PRIMARY]"
            Datos.Sql(Sql, "", False, True)
        Else
            Sql = "CREATE UNIQUE INDEX [I_BAL] ON [BAL]([CODBAL])"
            Datos.Sql(Sql, "", False, True)
        End If
        Dim oRow As DataRow
        Dim Estos() As String
        ' When BALANZAS is empty, no BAL rows are written, but the parameter deletions further
        ' down still run.
        If Par("BALANZAS") <> "" Then

            ' codigo;nombre;puerto
            ' 1:Ultimas:COM3;2:Picadora:COM2

            Estos = Get_Campos_Coma(Par("BALANZAS"))
            ' The loop starts at index 1, so element 0 of the split list is never turned into a
            ' row.
            For U1 = 1 To UBound(Estos)
                oRow = New_row("BAL")
                ' CODBAL is the entry's position in the list, not the code written inside the
                ' entry text.
                oRow("CODBAL") = U1
                oRow("ACTBAL") = "S"
                ' Colons inside each entry are turned into semicolons so that the semicolon
                ' splitter can return its fields; field 1 becomes DNSBAL and field 2 becomes
                ' PUEBAL. The entry is split twice, once for each field.
                oRow("DNSBAL") = Get_Campos_PuntiComa(Replace(Estos(U1), ":", ";"))(1)
                oRow("PUEBAL") = Get_Campos_PuntiComa(Replace(Estos(U1), ":", ";"))(2)
                ' ALMBAL and PVPBAL take the same position U1 from BALANALMS and BALANPVPS, so
                ' those lists must line up with BALANZAS entry by entry.
                oRow("ALMBAL") = Get_Campos_Coma(Par("BALANALMS"))(U1)
                oRow("PVPBAL") = Get_Campos_Coma(Par("BALANPVPS"))(U1)

                ' la descripcion completa
                oRow("DESBAL") = oRow("DNSBAL")

                ' S is rebuilt inside the loop but never depends on U1, so every scale row gets
                ' the same OPEBAL text.
                S = ""
                For NL = 1 To 10
                    If Par("BALVEN" & Format(NL, "00")) <> "" Then
                        ' Empty BALVENnn parameters are skipped. For example, BALVEN01 = "A" and
                        ' BALVEN03 = "B" with the others empty give "A;B;", which the trim below
                        ' turns into "A;B".
                        S = S & Par("BALVEN" & Format(NL, "00")) & ";"
                    End If
                Next
                ' Ultimas:02/10/2020;2;S,02/10/2020;2;S;Altas:02/10/2020;2;S,02/10/2020;2;S;
                ' quitamos último ;
                If S <> "" Then
                    ' This runs only when S is non-empty, so Len(S) - 1 is never negative; with
                    ' nothing collected, OPEBAL is simply never set.
                    S = Mid(S, 1, Len(S) - 1)
                    oRow("OPEBAL") = S
                End If

                ' Nulls are cleared before the row is saved, because only some columns of the new
                ' row were filled in above.
                Version7.QuitarNulos(oRow, True, False, "")
                Datos.Graba("BAL", oRow, "A", "", False, "", "", "", "", "")
            Next
        End If

        ' After these deletions the scale settings live only in BAL. They run whether or not any
        ' rows were written, so running the step again would find BALANZAS empty and create
        ' nothing.
        Datos.Sql("DELETE FROM PAR WHERE CODPAR = 'BALANZAS'", "", False, True)
        Datos.Sql("DELETE FROM PAR WHERE CODPAR = 'BALANALMS'", "", False, True)
        Datos.Sql("DELETE FROM PAR WHERE CODPAR = 'BALANPVPS'", "", False, True)
        Datos.Sql("DELETE FROM PAR WHERE CODPAR = 'BALVEN01'", "", False, True)
        Datos.Sql("DELETE FROM PAR WHERE CODPAR = 'BALVEN02'", "", False, True)
        Datos.Sql("DELETE FROM PAR WHERE CODPAR = 'BALVEN03'", "", False, True)
        Datos.Sql("DELETE FROM PAR WHERE CODPAR = 'BALVEN04'", "", False, True)
        Datos.Sql("DELETE FROM PAR WHERE CODPAR = 'BALVEN05'", "", False, True)
        Datos.Sql("DELETE FROM PAR WHERE CODPAR = 'BALVEN06'", "", False, True)
        Datos.Sql("DELETE FROM PAR WHERE CODPAR = 'BALVEN07'", "", False, True)
        Datos.Sql("DELETE FROM PAR WHERE CODPAR = 'BALVEN08'", "", False, True)
        Datos.Sql("DELETE FROM PAR WHERE CODPAR = 'BALVEN09'", "", False, True)
        Datos.Sql("DELETE FROM PAR WHERE CODPAR = 'BALVEN10'", "", False, True)

        ' MiVersion is updated before VERSION, so the next step in the chain computes its target
        ' from this new value.
        MiVersion = Cual
        ' This overwrites the "X" marker written at the start, which shows the step finished.
        Sql = "UPDATE VERSION SET VER = '" & Cual & "'"
        Datos.Sql(Sql, "", False, True)
        Abriendo.Text = "Nueva versión " & Cual & " actualizada"
        Application.DoEvents()
    End Sub
    Sub Version_763_764()
        Dim Cual As String
        Dim Sql, Ex As String
        Dim Donde As String
        Dim U1 As Integer
        U1 = Val(Mid(MiVersion, 3, 3)) + 1
        Cual = Mid(MiVersion, 1, 2) & Format(U1, "000")
        Sql = "UPDATE VERSION SET VER = '" & "X" & MiVersion & "'"
        Donde = ""
        Datos.Sql(Sql, Donde, False, True)
        Depura("Actualizando versión " & MiVersion & " a " & Cual & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Cual & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            ' On Error Resume Next
        End If

        ' After the new column is added, every existing OPEHOR row is set to 'S' by the next
        ' statement, so old rows do not keep an empty flag.
        Sql = "ALTER TABLE OPEHOR ADD TSNOPEHOR CHAR(1)"
        Ex = Arregla_Sql(Sql)
        Datos.Sql(Ex, "", False, True)

        ' There is no WHERE clause, so every row is set to 'S', including any that might already
        ' hold a value.
        Sql = "UPDATE OPEHOR SET TSNOPEHOR = 'S'"
        Datos.Sql(Sql, "", False, True)

        MiVersion = Cual
        Sql = "UPDATE VERSION SET VER = '" & Cual & "'"
        Datos.Sql(Sql, "", False, True)
        Abriendo.Text = "Nueva versión " & Cual & " actualizada"
        Application.DoEvents()
    End Sub
    Sub Version_762_763()
        Dim Cual As String
        Dim Sql, Ex As String
        Dim Donde As String
        Dim U1 As Integer
        U1 = Val(Mid(MiVersion, 3, 3)) + 1
        Cual = Mid(MiVersion, 1, 2) & Format(U1, "000")
        Sql = "UPDATE VERSION SET VER = '" & "X" & MiVersion & "'"
        Donde = ""
        Datos.Sql(Sql, Donde, False, True)
        Depura("Actualizando versión " & MiVersion & " a " & Cual & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Cual & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            ' On Error Resume Next
        End If

        ' The same three columns (a one-character flag, a date-time and a ten-character user
        ' field) are added in turn to CAC, CPC and CRC. Each column name carries its own table's
        ' suffix.
        Sql = "ALTER TABLE CAC ADD EMSONCAC CHAR(1)"
        Ex = Arregla_Sql(Sql)
        Datos.Sql(Ex, "", False, True)

        Sql = "ALTER TABLE CAC ADD EMFECCAC DATETIME"
        Ex = Arregla_Sql(Sql)
        Datos.Sql(Ex, "", False, True)
        Sql = "ALTER TABLE CAC ADD EMUSUCAC CHAR(10)"
        Ex = Arregla_Sql(Sql)
        Datos.Sql(Ex, "", False, True)


        Sql = "ALTER TABLE CPC ADD EMSONCPC CHAR(1)"
        Ex = Arregla_Sql(Sql)
        Datos.Sql(Ex, "", False, True)

        Sql = "ALTER TABLE CPC ADD EMFECCPC DATETIME"
        Ex = Arregla_Sql(Sql)
        Datos.Sql(Ex, "", False, True)
        Sql = "ALTER TABLE CPC ADD EMUSUCPC CHAR(10)"
        Ex = Arregla_Sql(Sql)
        Datos.Sql(Ex, "", False, True)

        Sql = "ALTER TABLE CRC ADD EMSONCRC CHAR(1)"
        Ex = Arregla_Sql(Sql)
        Datos.Sql(Ex, "", False, True)

        Sql = "ALTER TABLE CRC ADD EMFECCRC DATETIME"
        Ex = Arregla_Sql(Sql)
        Datos.Sql(Ex, "", False, True)
        Sql = "ALTER TABLE CRC ADD EMUSUCRC CHAR(10)"
        Ex = Arregla_Sql(Sql)
        Datos.Sql(Ex, "", False, True)


        MiVersion = Cual
        Sql = "UPDATE VERSION SET VER = '" & Cual & "'"
        Datos.Sql(Sql, "", False, True)
        Abriendo.Text = "Nueva versión " & Cual & " actualizada"
        Application.DoEvents()
    End Sub
    Sub Version_761_762()
        Dim Cual As String
        Dim Sql, Ex As String
        Dim Donde As String
        Dim U1 As Integer
        U1 = Val(Mid(MiVersion, 3, 3)) + 1
        Cual = Mid(MiVersion, 1, 2) & Format(U1, "000")
        Sql = "UPDATE VERSION SET VER = '" & "X" & MiVersion & "'"
        Donde = ""
        Datos.Sql(Sql, Donde, False, True)
        Depura("Actualizando versión " & MiVersion & " a " & Cual & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Cual & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            ' On Error Resume Next
        End If

        ' This step adds a single three-character column to DCO, wrapped in the usual version
        ' marker and version update.
        Sql = "ALTER TABLE DCO ADD PREPEDDCO CHAR(3)"
        Ex = Arregla_Sql(Sql)
        Datos.Sql(Ex, "", False, True)

        MiVersion = Cual
        Sql = "UPDATE VERSION SET VER = '" & Cual & "'"
        Datos.Sql(Sql, "", False, True)
        Abriendo.Text = "Nueva versión " & Cual & " actualizada"
        Application.DoEvents()
    End Sub
    Sub Version_760_761()
        Dim Cual As String
        Dim Sql, Ex As String
        Dim Donde As String
        Dim U1 As Integer
        U1 = Val(Mid(MiVersion, 3, 3)) + 1
        Cual = Mid(MiVersion, 1, 2) & Format(U1, "000")
        Sql = "UPDATE VERSION SET VER = '" & "X" & MiVersion & "'"
        Donde = ""
        Datos.Sql(Sql, Donde, False, True)
        Depura("Actualizando versión " & MiVersion & " a " & Cual & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Cual & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            ' On Error Resume Next

        End If

        ' This step adds a single column, CODOK, to ETIEAN.
        Sql = "ALTER TABLE ETIEAN ADD CODOK VARCHAR(15)"
        Ex = Arregla_Sql(Sql)
        Datos.Sql(Ex, "", False, True)

        MiVersion = Cual
        Sql = "UPDATE VERSION SET VER = '" & Cual & "'"
        Datos.Sql(Sql, "", False, True)
        Abriendo.Text = "Nueva versión " & Cual & " actualizada"
        Application.DoEvents()
    End Sub
    Sub Version_759_760()
        Dim Cual As String
        Dim Sql, Ex As String
        Dim Donde As String
        Dim U1 As Integer
        U1 = Val(Mid(MiVersion, 3, 3)) + 1
        Cual = Mid(MiVersion, 1, 2) & Format(U1, "000")
        Sql = "UPDATE VERSION SET VER = '" & "X" & MiVersion & "'"
        Donde = ""
        Datos.Sql(Sql, Donde, False, True)
        Depura("Actualizando versión " & MiVersion & " a " & Cual & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Cual & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            ' On Error Resume Next

        End If

        ' ENV, ETIEAN, ETI and ETX each get a thirty-character column. ETIEAN and ETI both use the
        ' column name PAGETI.
        Sql = "ALTER TABLE ENV ADD PAGENV VARCHAR(30)"
        Ex = Arregla_Sql(Sql)
        Datos.Sql(Ex, "", False, True)

        Sql = "ALTER TABLE ETIEAN ADD PAGETI VARCHAR(30)"
        Ex = Arregla_Sql(Sql)
        Datos.Sql(Ex, "", False, True)

        Sql = "ALTER TABLE ETI ADD PAGETI VARCHAR(30)"
        Ex = Arregla_Sql(Sql)
        Datos.Sql(Ex, "", False, True)

        Sql = "ALTER TABLE ETX ADD PAGETX VARCHAR(30)"
        Ex = Arregla_Sql(Sql)
        Datos.Sql(Ex, "", False, True)

        MiVersion = Cual
        Sql = "UPDATE VERSION SET VER = '" & Cual & "'"
        Datos.Sql(Sql, "", False, True)
        Abriendo.Text = "Nueva versión " & Cual & " actualizada"
        Application.DoEvents()
    End Sub
    Sub Version_758_759()
        Dim Cual As String
        Dim Sql, Ex As String
        Dim Donde As String
        Dim U1 As Integer
        U1 = Val(Mid(MiVersion, 3, 3)) + 1
        Cual = Mid(MiVersion, 1, 2) & Format(U1, "000")
        Sql = "UPDATE VERSION SET VER = '" & "X" & MiVersion & "'"
        Donde = ""
        Datos.Sql(Sql, Donde, False, True)
        Depura("Actualizando versión " & MiVersion & " a " & Cual & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Cual & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            ' On Error Resume Next

        End If

        ' This statement changes the type of an existing column instead of adding one, so it runs
        ' on ART rows that already hold data. Its SQL is passed to Arregla_Sql in a single
        ' expression.
        Sql = Arregla_Sql("ALTER TABLE ART ALTER COLUMN CO1ART VARCHAR(20)")
        Datos.Sql(Sql, "", False, True)

        ' EANPATART is added to ART right after CO1ART is changed, in the same upgrade step.
        Sql = "ALTER TABLE ART ADD EANPATART VARCHAR(90)"
        Ex = Arregla_Sql(Sql)
        Datos.Sql(Ex, "", False, True)

        MiVersion = Cual
        Sql = "UPDATE VERSION SET VER = '" & Cual & "'"
        Datos.Sql(Sql, "", False, True)
        Abriendo.Text = "Nueva versión " & Cual & " actualizada"
        Application.DoEvents()
    End Sub
    Sub Version_757_758()
        Dim Cual As String
        Dim Sql, Ex As String
        Dim Donde As String
        Dim U1 As Integer
        U1 = Val(Mid(MiVersion, 3, 3)) + 1
        Cual = Mid(MiVersion, 1, 2) & Format(U1, "000")
        Sql = "UPDATE VERSION SET VER = '" & "X" & MiVersion & "'"
        Donde = ""
        Datos.Sql(Sql, Donde, False, True)
        Depura("Actualizando versión " & MiVersion & " a " & Cual & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Cual & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            ' On Error Resume Next

        End If

        ' This step adds only SRECAPARA to ARA, between the usual version marker and version
        ' update.
        Sql = "ALTER TABLE ARA ADD SRECAPARA VARCHAR(30)"
        Ex = Arregla_Sql(Sql)
        Datos.Sql(Ex, "", False, True)

        MiVersion = Cual
        Sql = "UPDATE VERSION SET VER = '" & Cual & "'"
        Datos.Sql(Sql, "", False, True)
        Abriendo.Text = "Nueva versión " & Cual & " actualizada"
        Application.DoEvents()
    End Sub
    Sub Version_756_757()
        Dim Cual As String
        Dim Sql, Ex As String
        Dim Donde As String
        Dim U1 As Integer
        U1 = Val(Mid(MiVersion, 3, 3)) + 1
        Cual = Mid(MiVersion, 1, 2) & Format(U1, "000")
        Sql = "UPDATE VERSION SET VER = '" & "X" & MiVersion & "'"
        Donde = ""
        Datos.Sql(Sql, Donde, False, True)
        Depura("Actualizando versión " & MiVersion & " a " & Cual & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Cual & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            ' On Error Resume Next

        End If

        ' TIPENV is added to ENV here; a later step adds PAGENV to the same table.
        Sql = "ALTER TABLE ENV ADD TIPENV VARCHAR(10)"
        Ex = Arregla_Sql(Sql)
        Datos.Sql(Ex, "", False, True)

        MiVersion = Cual
        Sql = "UPDATE VERSION SET VER = '" & Cual & "'"
        Datos.Sql(Sql, "", False, True)
        Abriendo.Text = "Nueva versión " & Cual & " actualizada"
        Application.DoEvents()
    End Sub
    Sub Version_755_756()
        Dim Cual As String
        Dim Sql, Ex As String
        Dim Donde As String
        Dim U1 As Integer
        U1 = Val(Mid(MiVersion, 3, 3)) + 1
        Cual = Mid(MiVersion, 1, 2) & Format(U1, "000")
        Sql = "UPDATE VERSION SET VER = '" & "X" & MiVersion & "'"
        Donde = ""
        Datos.Sql(Sql, Donde, False, True)
        Depura("Actualizando versión " & MiVersion & " a " & Cual & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Cual & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            ' On Error Resume Next

        End If

        ' ETIEAN gets three identical sixty-five-character text columns, TXT1 to TXT3, each added
        ' by its own statement.
        Sql = "ALTER TABLE ETIEAN ADD TXT1 VARCHAR(65)"
        Ex = Arregla_Sql(Sql)
        Datos.Sql(Ex, "", False, True)


        Sql = "ALTER TABLE ETIEAN ADD TXT2 VARCHAR(65)"
        Ex = Arregla_Sql(Sql)
        Datos.Sql(Ex, "", False, True)

        Sql = "ALTER TABLE ETIEAN ADD TXT3 VARCHAR(65)"
        Ex = Arregla_Sql(Sql)
        Datos.Sql(Ex, "", False, True)

        MiVersion = Cual
        Sql = "UPDATE VERSION SET VER = '" & Cual & "'"
        Datos.Sql(Sql, "", False, True)
        Abriendo.Text = "Nueva versión " & Cual & " actualizada"
        Application.DoEvents()
    End Sub
End Class
