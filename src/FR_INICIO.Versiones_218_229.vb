' Holds a chain of schema-upgrade steps, each moving the database's stored version number forward
' by one. Every step derives its target version from the shared MiVersion field and first writes
' the current version back to the VERSION table with an 'X' prefix. It then runs its ALTER,
' CREATE, UPDATE or INSERT statements through Datos.Sql and finally stores the new version both in
' MiVersion and in VERSION. Because each step reads the MiVersion value left by the previous one,
' the steps produce consecutive numbers only when run in ascending order. The Abriendo label, the
' wait cursor and a message passed to Depura report progress.
Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Adds three CUE and three BAI columns to CFP and TIPICLI to CLI; every other method here
    ''' repeats the same framing around its own statements.
    ''' </summary>
    Public Sub Version_228_229()

        Dim Parte1, Sql As String
        Dim Parte2 As Integer

        ' Takes characters 3 to 5 of MiVersion as the numeric part and keeps the first two as a
        ' prefix: a value such as "01228" gives Parte2 = 229 and Parte1 = "01229". Val returns 0
        ' for a non-numeric part, giving "001", and a part of 999 formats as "1000", so Parte1
        ' then grows to six characters.
        Parte2 = Val(Mid(MiVersion, 3, 3)) + 1
        Parte1 = Mid(MiVersion, 1, 2) & Format(Parte2, "000")

        ' While the step runs, VERSION holds the old number with an 'X' in front. Only the final
        ' UPDATE replaces it, so a step that stops partway leaves the X-prefixed value behind.
        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        ' The same progress text goes to Depura and to Abriendo, and both include the Glo_Catalogo
        ' value.
        Depura("Actualizando versión " & MiVersion & " a " & Parte1 & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Parte1 & ". Espere..."
        ' The wait cursor and DoEvents let the form repaint the Abriendo text before the schema
        ' statements run on the UI thread.
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        ' When Iniciando7 is set, an error in any later statement is skipped and execution
        ' continues with the next line, so a failing statement does not stop the step. Otherwise
        ' the error leaves the method before MiVersion and VERSION are advanced.
        If Iniciando7 Then
            On Error Resume Next
        End If

        ' DDL statements pass through Arregla_Sql before execution, while the plain UPDATE and
        ' INSERT statements in this class are sent to Datos.Sql as written.
        Sql = "ALTER TABLE CFP ADD CUE1CFP VARCHAR(10)"
        Datos.Sql(Arregla_Sql(Sql), "", False, True)
        Sql = "ALTER TABLE CFP ADD CUE2CFP VARCHAR(10)"
        Datos.Sql(Arregla_Sql(Sql), "", False, True)
        Sql = "ALTER TABLE CFP ADD CUE3CFP VARCHAR(10)"
        Datos.Sql(Arregla_Sql(Sql), "", False, True)

        Sql = "ALTER TABLE CFP ADD BAI1CFP DECIMAL"
        Datos.Sql(Arregla_Sql(Sql), "", False, True)
        Sql = "ALTER TABLE CFP ADD BAI2CFP DECIMAL"
        Datos.Sql(Arregla_Sql(Sql), "", False, True)
        Sql = "ALTER TABLE CFP ADD BAI3CFP DECIMAL"
        Datos.Sql(Arregla_Sql(Sql), "", False, True)

        Sql = "ALTER TABLE CLI ADD TIPICLI CHAR(1)"
        Datos.Sql(Arregla_Sql(Sql), "", False, True)

        ' Advancing MiVersion is what lets the next step compute the following number; without it
        ' the next step would target this same version again.
        MiVersion = Parte1

        ' Storing the new number removes the 'X' marker and marks the step as finished.
        Datos.Sql("UPDATE VERSION SET VER = '" & Parte1 & "'", "", False, True)

        ' Reports completion on Abriendo; DoEvents repaints it before control returns.
        Abriendo.Text = "Nueva versión " & Parte1 & " actualizada"
        Application.DoEvents()


    End Sub

    ''' <summary>
    ''' Changes CAJDPL and CAJDPK to DECIMAL. ALTER COLUMN replaces the existing column type rather
    ''' than adding a column.
    ''' </summary>
    Public Sub Version_227_228()

        Dim Parte1, Sql As String
        Dim Parte2 As Integer

        Parte2 = Val(Mid(MiVersion, 3, 3)) + 1
        Parte1 = Mid(MiVersion, 1, 2) & Format(Parte2, "000")

        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & Parte1 & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Parte1 & ". Espere..."
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then
            On Error Resume Next
        End If

        Sql = "ALTER TABLE DPL ALTER COLUMN CAJDPL DECIMAL"
        Datos.Sql(Arregla_Sql(Sql), "", False, True)
        Sql = "ALTER TABLE DPK ALTER COLUMN CAJDPK DECIMAL"
        Datos.Sql(Arregla_Sql(Sql), "", False, True)

        MiVersion = Parte1

        Datos.Sql("UPDATE VERSION SET VER = '" & Parte1 & "'", "", False, True)

        Abriendo.Text = "Nueva versión " & Parte1 & " actualizada"
        Application.DoEvents()


    End Sub

    ''' <summary>
    ''' Adds CEDBCO, a 15-character text column, to BCO.
    ''' </summary>
    Public Sub Version_226_227()

        Dim Parte1, Sql As String
        Dim Parte2 As Integer

        Parte2 = Val(Mid(MiVersion, 3, 3)) + 1
        Parte1 = Mid(MiVersion, 1, 2) & Format(Parte2, "000")

        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & Parte1 & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Parte1 & ". Espere..."
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then
            On Error Resume Next
        End If

        Sql = "ALTER TABLE BCO ADD CEDBCO VARCHAR(15)"
        Datos.Sql(Arregla_Sql(Sql), "", False, True)

        MiVersion = Parte1

        Datos.Sql("UPDATE VERSION SET VER = '" & Parte1 & "'", "", False, True)

        Abriendo.Text = "Nueva versión " & Parte1 & " actualizada"
        Application.DoEvents()


    End Sub

    ''' <summary>
    ''' Renames the ACU row that Version_224_225 inserted as 'SERIE-CFC-EXPORT' and updates the
    ''' EXPCONT description to the new name.
    ''' </summary>
    Public Sub Version_225_226()

        Dim Parte1, Sql As String
        Dim Parte2 As Integer

        Parte2 = Val(Mid(MiVersion, 3, 3)) + 1
        Parte1 = Mid(MiVersion, 1, 2) & Format(Parte2, "000")

        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & Parte1 & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Parte1 & ". Espere..."
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then
            On Error Resume Next
        End If

        ' The NOT EXISTS guard skips the rename when a 'SERIE-CFC-E' row is already present, so
        ' the step never produces two rows with that description. In that case the old row keeps
        ' its name.
        Sql = "UPDATE ACU SET DESACU = 'SERIE-CFC-E' WHERE DESACU = 'SERIE-CFC-EXPORT' AND NOT EXISTS ( SELECT * FROM ACU WHERE DESACU = 'SERIE-CFC-E' )"
        Datos.Sql(Sql, "", False, True)

        ' Only the NOMPAR text of EXPCONT changes; its VALPAR stays as it was inserted.
        Sql = "UPDATE PAR SET NOMPAR = 'Utiliza contador SERIE-CFC-E para facturas exportación (S/N)' WHERE CODPAR = 'EXPCONT'"
        Datos.Sql(Sql, "", False, True)

        MiVersion = Parte1

        Datos.Sql("UPDATE VERSION SET VER = '" & Parte1 & "'", "", False, True)

        Abriendo.Text = "Nueva versión " & Parte1 & " actualizada"
        Application.DoEvents()


    End Sub

    ''' <summary>
    ''' Widens several FAUETI and ETI text columns and adds date columns to both tables. It then
    ''' reserves a DRNACU number for a new ACU row and registers the EXPCONT parameter with value
    ''' 'N'.
    ''' </summary>
    Public Sub Version_224_225()

        Dim Parte1, Sql, Sql1 As String
        Dim Parte2 As Integer
        Dim MiDataSet As DataSet
        Dim XDrn As Short

        Parte2 = Val(Mid(MiVersion, 3, 3)) + 1
        Parte1 = Mid(MiVersion, 1, 2) & Format(Parte2, "000")

        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & Parte1 & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Parte1 & ". Espere..."
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then
            On Error Resume Next
        End If

        ' PROFAUETI becomes 25 characters, DESFAUETI, EMAFAUETI and DESETI become 50, and
        ' CPOFAUETI a fixed eight.
        Sql = "ALTER TABLE FAUETI ALTER COLUMN PROFAUETI VARCHAR(25)"
        Datos.Sql(Arregla_Sql(Sql), "", False, True)

        Sql = "ALTER TABLE FAUETI ALTER COLUMN DESFAUETI VARCHAR(50)"
        Datos.Sql(Arregla_Sql(Sql), "", False, True)

        Sql = "ALTER TABLE FAUETI ALTER COLUMN EMAFAUETI VARCHAR(50)"
        Datos.Sql(Arregla_Sql(Sql), "", False, True)

        Sql = "ALTER TABLE ETI ALTER COLUMN DESETI VARCHAR(50)"
        Datos.Sql(Arregla_Sql(Sql), "", False, True)

        Sql = "ALTER TABLE FAUETI ALTER COLUMN CPOFAUETI CHAR(8)"
        Datos.Sql(Arregla_Sql(Sql), "", False, True)

        Sql = "ALTER TABLE ETI ADD FECETI DATE"
        Datos.Sql(Arregla_Sql(Sql), "", False, True)

        Sql = "ALTER TABLE FAUETI ADD FECFAUETI DATE"
        Datos.Sql(Arregla_Sql(Sql), "", False, True)


        ' Scans DRNACU values 900 to 1000 in order and inserts the new row at the first value with
        ' no ACU row. For example, if 900 and 901 are taken, the row gets 902. If all 101 values
        ' are in use, no row is inserted.
        For XDrn = 900 To 1000
            Sql1 = "SELECT * FROM ACU WHERE DRNACU = " & XDrn
            MiDataSet = Datos.Sel(Sql1, "", "", False, False, "", "", False)
            If MiDataSet.Tables(0).Rows.Count = 0 Then
                Sql = "INSERT INTO ACU (NUMACU,DESACU,DRNACU) VALUES (0,'SERIE-CFC-EXPORT'," & XDrn & ")"
                Datos.Sql(Sql, "", False, True)
                ' Leaving the loop right after the insert means at most one row is created.
                Exit For
            End If
        Next

        ' Añadimos el parámetro para facturas con contador específico expo
        Sql = "INSERT INTO PAR (CODPAR,USUPAR,VALPAR,NOMPAR) VALUES ('EXPCONT','XTODOS','N','Utiliza contador SERIE-CFC-EXPORT para facturas exportación (S/N)')"
        ' USUPAR 'XTODOS' matches the other parameter inserts in this class.
        Datos.Sql(Sql, "", False, True)

        MiVersion = Parte1

        Datos.Sql("UPDATE VERSION SET VER = '" & Parte1 & "'", "", False, True)

        Abriendo.Text = "Nueva versión " & Parte1 & " actualizada"
        Application.DoEvents()


    End Sub

    ''' <summary>
    ''' Adds NOECRE to CRE, fills it with 'N', registers DEV4315 with value 'S' and widens JUSCA1 to
    ''' 20 characters.
    ''' </summary>
    Public Sub Version_223_224()

        Dim Parte1, Sql As String
        Dim Parte2 As Integer

        Parte2 = Val(Mid(MiVersion, 3, 3)) + 1
        Parte1 = Mid(MiVersion, 1, 2) & Format(Parte2, "000")

        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & Parte1 & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Parte1 & ". Espere..."
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then
            On Error Resume Next
        End If

        Sql = "ALTER TABLE CRE ADD NOECRE CHAR(1)"
        Datos.Sql(Arregla_Sql(Sql), "", False, True)

        ' This UPDATE must follow the ALTER because the column has to exist first. It sets every
        ' existing CRE row, so none of the rows present now keep a NULL NOECRE.
        Sql = "UPDATE CRE SET NOECRE = 'N'"
        Datos.Sql(Sql, "", False, True)

        Sql = "INSERT INTO PAR (CODPAR,USUPAR,VALPAR,NOMPAR) VALUES ('DEV4315','XTODOS','S','Devoluciones de efectos a la 4315 (S/N)')"
        Datos.Sql(Sql, "", False, True)

        Sql = "ALTER TABLE CA1 ALTER COLUMN JUSCA1 VARCHAR(20)"
        Datos.Sql(Arregla_Sql(Sql), "", False, True)

        MiVersion = Parte1

        Datos.Sql("UPDATE VERSION SET VER = '" & Parte1 & "'", "", False, True)

        Abriendo.Text = "Nueva versión " & Parte1 & " actualizada"
        Application.DoEvents()


    End Sub

    ''' <summary>
    ''' Adds two-character CPAICLI and CPAIPRO columns and eight-character CPEXDIE and CPEXDIP
    ''' columns, then creates the PAI table.
    ''' </summary>
    Public Sub Version_222_223()

        Dim Parte1, Sql As String
        Dim Parte2 As Integer

        Parte2 = Val(Mid(MiVersion, 3, 3)) + 1
        Parte1 = Mid(MiVersion, 1, 2) & Format(Parte2, "000")

        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & Parte1 & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Parte1 & ". Espere..."
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then
            On Error Resume Next
        End If

        Sql = "ALTER TABLE CLI ADD CPAICLI CHAR(2)"
        Datos.Sql(Arregla_Sql(Sql), "", False, True)

        Sql = "ALTER TABLE PRO ADD CPAIPRO CHAR(2)"
        Datos.Sql(Arregla_Sql(Sql), "", False, True)

        Sql = "ALTER TABLE DIE ADD CPEXDIE CHAR(8)"
        Datos.Sql(Arregla_Sql(Sql), "", False, True)

        Sql = "ALTER TABLE DIP ADD CPEXDIP CHAR(8)"
        Datos.Sql(Arregla_Sql(Sql), "", False, True)

        Sql = "CREATE TABLE PAI ( CODPAI CHAR(2) NOT NULL, " &
                                " NOMPAI CHAR(50) " &
                                ") "
        Datos.Sql(Arregla_Sql(Sql), "", False, True)

        ' SqlServer selects the key syntax: a clustered primary key on CODPAI for SQL Server,
        ' otherwise a unique index with the same name I_PAI. Either way, CODPAI values stay
        ' unique.
        If SqlServer Then
            Sql = "ALTER TABLE [PAI] WITH NOCHECK ADD CONSTRAINT [I_PAI] PRIMARY KEY CLUSTERED ([CODPAI]) ON [PRIMARY]"
            Datos.Sql(Sql, "", False, True)
        Else
            Sql = "CREATE UNIQUE INDEX [I_PAI] ON [PAI]([CODPAI])"
            Datos.Sql(Sql, "", False, True)
        End If

        ' Paises runs only after PAI and its key exist.
        Paises()

        MiVersion = Parte1

        Datos.Sql("UPDATE VERSION SET VER = '" & Parte1 & "'", "", False, True)

        Abriendo.Text = "Nueva versión " & Parte1 & " actualizada"
        Application.DoEvents()


    End Sub

    ''' <summary>
    ''' Adds the FECRCPC date column to CPC.
    ''' </summary>
    Public Sub Version_221_222()

        Dim Parte1, Sql As String
        Dim Parte2 As Integer

        Parte2 = Val(Mid(MiVersion, 3, 3)) + 1
        Parte1 = Mid(MiVersion, 1, 2) & Format(Parte2, "000")

        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & Parte1 & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Parte1 & ". Espere..."
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then
            On Error Resume Next
        End If

        Sql = "ALTER TABLE CPC ADD FECRCPC DATE"
        Datos.Sql(Arregla_Sql(Sql), "", False, True)

        MiVersion = Parte1

        Datos.Sql("UPDATE VERSION SET VER = '" & Parte1 & "'", "", False, True)

        Abriendo.Text = "Nueva versión " & Parte1 & " actualizada"
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Widens BCECAR, BCECLI, BCEAGE and BCEDIE to 40 characters. BCECAR is added at 30 characters
    ''' by Version_219_220, so that step must run first.
    ''' </summary>
    Public Sub Version_220_221()

        Dim Parte1, Sql As String
        Dim Parte2 As Integer

        Parte2 = Val(Mid(MiVersion, 3, 3)) + 1
        Parte1 = Mid(MiVersion, 1, 2) & Format(Parte2, "000")

        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & Parte1 & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Parte1 & ". Espere..."
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then
            On Error Resume Next
        End If

        Sql = "ALTER TABLE CAR ALTER COLUMN BCECAR VARCHAR(40)"
        Datos.Sql(Arregla_Sql(Sql), "", False, True)
        Sql = "ALTER TABLE CLI ALTER COLUMN BCECLI VARCHAR(40)"
        Datos.Sql(Arregla_Sql(Sql), "", False, True)
        Sql = "ALTER TABLE AGE ALTER COLUMN BCEAGE VARCHAR(40)"
        Datos.Sql(Arregla_Sql(Sql), "", False, True)
        Sql = "ALTER TABLE DIE ALTER COLUMN BCEDIE VARCHAR(40)"
        Datos.Sql(Arregla_Sql(Sql), "", False, True)


        MiVersion = Parte1

        Datos.Sql("UPDATE VERSION SET VER = '" & Parte1 & "'", "", False, True)

        Abriendo.Text = "Nueva versión " & Parte1 & " actualizada"
        Application.DoEvents()


    End Sub

    ''' <summary>
    ''' Adds BCECAR to CAR as a 30-character column, which Version_220_221 later widens.
    ''' </summary>
    Public Sub Version_219_220()

        Dim Parte1, Sql As String
        Dim Parte2 As Integer

        Parte2 = Val(Mid(MiVersion, 3, 3)) + 1
        Parte1 = Mid(MiVersion, 1, 2) & Format(Parte2, "000")

        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & Parte1 & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Parte1 & ". Espere..."
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then
            On Error Resume Next
        End If

        Sql = "ALTER TABLE CAR ADD BCECAR VARCHAR(30)"
        Datos.Sql(Arregla_Sql(Sql), "", False, True)

        MiVersion = Parte1

        Datos.Sql("UPDATE VERSION SET VER = '" & Parte1 & "'", "", False, True)

        Abriendo.Text = "Nueva versión " & Parte1 & " actualizada"
        Application.DoEvents()


    End Sub

    ''' <summary>
    ''' Adds the single-character AOSCFGPRE column to CFGPRE; this is the earliest step in the
    ''' class.
    ''' </summary>
    Public Sub Version_218_219()

        Dim Parte1, Sql As String
        Dim Parte2 As Integer

        Parte2 = Val(Mid(MiVersion, 3, 3)) + 1
        Parte1 = Mid(MiVersion, 1, 2) & Format(Parte2, "000")

        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & Parte1 & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Parte1 & ". Espere..."
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then
            On Error Resume Next
        End If

        Sql = "ALTER TABLE CFGPRE ADD AOSCFGPRE CHAR(1)"
        Datos.Sql(Arregla_Sql(Sql), "", False, True)

        MiVersion = Parte1

        Datos.Sql("UPDATE VERSION SET VER = '" & Parte1 & "'", "", False, True)

        Abriendo.Text = "Nueva versión " & Parte1 & " actualizada"
        Application.DoEvents()

    End Sub


End Class
