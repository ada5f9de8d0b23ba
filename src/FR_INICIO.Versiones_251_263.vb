' Upgrades the database structure one version step at a time, each public method moving from the
' number in its name to the next. Every method takes the same path: it derives the next version
' string from the shared MiVersion, writes an X-prefixed copy of the old version into VERSION,
' shows progress in Abriendo, runs its ALTER, CREATE, UPDATE or INSERT statements through Datos,
' and finally stores the new version in both VERSION and MiVersion. No method checks that
' MiVersion matches its name, so the caller must invoke them in ascending order. Iniciando7
' decides whether failing statements are skipped, and SqlServer selects engine-specific SQL.
Partial Public Class FR_INICIO

    Inherits System.Windows.Forms.Form

    Public Sub Version_262_263()
        '-------------------------
        'De : 262 A 263
        '-------------------------
        Dim Nueva_Version As String
        Dim Num_Nueva As Integer
        Dim Sql As String

        ' Characters 3 to 5 of MiVersion hold the numeric step. For a value shaped like AB262,
        ' Mid$ reads "262", Val turns it into 262 and adding one gives 263. Val returns 0 for text
        ' that does not start with digits, so a malformed version would become step 1.
        Num_Nueva = CInt(Val(Mid$(MiVersion, 3, 3)) + 1)
        ' The first two characters are kept and the number is zero-padded to three digits, so
        ' AB262 becomes AB263 and a step of 9 would be written as 009. Above 999 the string grows
        ' to six characters.
        Nueva_Version = Mid$(MiVersion, 1, 2) + Format(Num_Nueva, "000")

        ' The old version is stored with an X in front before any change is made, so VERSION holds
        ' no plain version value until the final UPDATE at the end of this method runs.
        Sql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(Sql, "", False, True)

        ' Both the log entry and the label name Glo_Catalogo beside the old and new versions.
        ' DoEvents below lets the label text and the wait cursor repaint before the statements
        ' start.
        Depura("Actualizando versión " & MiVersion & " a " & Nueva_Version & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") " & "Actualizando versión " & MiVersion & " a " & Nueva_Version & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        ' Only while Iniciando7 is True is an error in the statements below passed over, for
        ' example an ALTER that adds a column already present. Otherwise an error raised below
        ' leaves the method before the final UPDATE, and the X-marked value stays stored.
        If Iniciando7 Then On Error Resume Next

        ' Schema-changing statements go through Arregla_Sql before they run. Plain UPDATE
        ' statements and the key or index statements further down are sent as written.
        Sql = "ALTER TABLE AEA ADD DESAEA CHAR(50)"
        Sql = Arregla_Sql(Sql)
        Datos.Sql(Sql, "", False, True)

        Sql = "ALTER TABLE AEA ADD MEDAEA CHAR(3)"
        Sql = Arregla_Sql(Sql)
        Datos.Sql(Sql, "", False, True)

        Sql = "ALTER TABLE INM ADD BLQINM CHAR(1)"
        Sql = Arregla_Sql(Sql)
        Datos.Sql(Sql, "", False, True)

        Sql = "ALTER TABLE INM ADD GRUINM CHAR(3)"
        Sql = Arregla_Sql(Sql)
        Datos.Sql(Sql, "", False, True)

        ' This comes right after BLQINM is added, so every existing INM row gets 'N' instead of a
        ' null. It must stay after that ALTER.
        Sql = "UPDATE INM SET BLQINM = 'N'"
        Datos.Sql(Sql, "", False, True)

        ' GRUINM is created without a key. CODGRUINM is made unique in the next step: by a
        ' clustered primary key on SQL Server, or by a unique index otherwise.
        Sql = "CREATE TABLE GRUINM ( CODGRUINM CHAR(3) NOT NULL, " & _
                                     " NOMGRUINM CHAR(30) " & _
                                  ")  "
        Sql = Arregla_Sql(Sql)
        Datos.Sql(Sql, "", False, True)

        If SqlServer Then
            Sql = "ALTER TABLE [GRUINM] WITH NOCHECK ADD CONSTRAINT [I_GRUINM] PRIMARY KEY CLUSTERED ([CODGRUINM]) ON [PRIMARY]"
            Datos.Sql(Sql, "", False, True)
        Else
            Sql = "CREATE UNIQUE INDEX [I_GRUINM] ON [GRUINM]([CODGRUINM])"
            Datos.Sql(Sql, "", False, True)
        End If

        ' MiVersion is set before the VERSION row is written. The next upgrade method therefore
        ' computes its step from the new value, AB263 in the example, even if this last statement
        ' fails under Resume Next.
        MiVersion = Nueva_Version
        Sql = "UPDATE VERSION SET VER = '" & Nueva_Version & "'"
        Datos.Sql(Sql, "", False, True)

        Abriendo.Text = "Nueva versión " & Nueva_Version & " actualizada"
        Application.DoEvents()

    End Sub

    Public Sub Version_261_262()
        '-------------------------
        'De : 261 A 262
        '-------------------------
        Dim Nueva_Version As String
        Dim Num_Nueva As Integer
        Dim Sql As String
        Dim Ds As DataSet
        Dim Dr As DataRow


        Num_Nueva = CInt(Val(Mid$(MiVersion, 3, 3)) + 1)
        Nueva_Version = Mid$(MiVersion, 1, 2) + Format(Num_Nueva, "000")

        Sql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(Sql, "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & Nueva_Version & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") " & "Actualizando versión " & MiVersion & " a " & Nueva_Version & ". Espere..."
        ' The wait cursor set here is not restored anywhere in this method.
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        ' The code looks for a bank row with code TAR first, so running this step again does not
        ' add a second one.
        Sql = "SELECT * FROM BCO WHERE CODBCO = 'TAR'"
        Ds = Datos.Sel(Sql, "", "", False, False, "", "", False)
        If Ds.Tables(0).Rows.Count = 0 Then
            ' The new row comes from Datos.New_row for table BCO. Only the code, name, two account
            ' fields and suffix are filled, and Version7.QuitarNulos is called on the row before
            ' Datos.Graba saves it.
            Dr = Datos.New_row("BCO")
            Dr("CODBCO") = "TAR"
            Dr("NOMBCO") = "TARJETA CRÉDITO TPV"
            Dr("CUEBCO") = "5720000001"
            Dr("EFEBCO") = "5720000001"
            Dr("SUFBCO") = "000"
            Version7.QuitarNulos(Dr, True, False, "")
            Datos.Graba("BCO", Dr, "", "", False, "", "", "", "", "")
        End If

        ' The version only advances after the BCO check, whether or not a row was added.
        MiVersion = Nueva_Version
        Sql = "UPDATE VERSION SET VER = '" & Nueva_Version & "'"
        Datos.Sql(Sql, "", False, True)

        Abriendo.Text = "Nueva versión " & Nueva_Version & " actualizada"
        Application.DoEvents()

    End Sub

    Public Sub Version_260_261()
        '-------------------------
        'De : 260 A 261
        '-------------------------
        Dim Nueva_Version As String
        Dim Num_Nueva As Integer
        Dim Sql As String

        Num_Nueva = CInt(Val(Mid$(MiVersion, 3, 3)) + 1)
        Nueva_Version = Mid$(MiVersion, 1, 2) + Format(Num_Nueva, "000")

        Sql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(Sql, "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & Nueva_Version & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") " & "Actualizando versión " & MiVersion & " a " & Nueva_Version & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        ' Nothing runs between the error setting and the final UPDATE, so this step makes no
        ' structural change and only advances the stored version by one.
        If Iniciando7 Then On Error Resume Next

        MiVersion = Nueva_Version
        Sql = "UPDATE VERSION SET VER = '" & Nueva_Version & "'"
        Datos.Sql(Sql, "", False, True)

        Abriendo.Text = "Nueva versión " & Nueva_Version & " actualizada"
        Application.DoEvents()

    End Sub


    Public Sub Version_259_260()
        '-------------------------
        'De : 259 A 260
        '-------------------------
        Dim Nueva_Version As String
        Dim Num_Nueva As Integer
        Dim Sql As String


        Num_Nueva = CInt(Val(Mid$(MiVersion, 3, 3)) + 1)
        Nueva_Version = Mid$(MiVersion, 1, 2) + Format(Num_Nueva, "000")

        Sql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(Sql, "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & Nueva_Version & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") " & "Actualizando versión " & MiVersion & " a " & Nueva_Version & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        ' Only the SQL Server branch declares a default of 'N' for ENVSNCPP. The other branch
        ' declares none, and neither branch updates existing CPP rows afterwards.
        If SqlServer Then
            Sql = "ALTER TABLE CPP ADD ENVSNCPP CHAR(1) DEFAULT 'N'"
            Sql = Arregla_Sql(Sql)
            Datos.Sql(Sql, "", False, True)
        Else
            Sql = "ALTER TABLE CPP ADD ENVSNCPP CHAR(1)"
            Sql = Arregla_Sql(Sql)
            Datos.Sql(Sql, "", False, True)
        End If

        MiVersion = Nueva_Version
        Sql = "UPDATE VERSION SET VER = '" & Nueva_Version & "'"
        Datos.Sql(Sql, "", False, True)

        Abriendo.Text = "Nueva versión " & Nueva_Version & " actualizada"
        Application.DoEvents()

    End Sub

    Public Sub Version_258_259()
        '-------------------------
        'De : 258 A 259
        '-------------------------
        Dim Nueva_Version As String
        Dim Num_Nueva As Integer
        Dim Sql As String

        Num_Nueva = CInt(Val(Mid$(MiVersion, 3, 3)) + 1)
        Nueva_Version = Mid$(MiVersion, 1, 2) + Format(Num_Nueva, "000")

        Sql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(Sql, "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & Nueva_Version & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") " & "Actualizando versión " & MiVersion & " a " & Nueva_Version & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        ' This changes the declared type of the existing DIROPE column to CHAR(50) rather than
        ' adding a column. Under Resume Next, a refusal by the engine is passed over and the
        ' version still advances.
        Sql = "ALTER TABLE OPE ALTER COLUMN DIROPE CHAR(50)"
        Sql = Arregla_Sql(Sql)
        Datos.Sql(Sql, "", False, True)

        MiVersion = Nueva_Version
        Sql = "UPDATE VERSION SET VER = '" & Nueva_Version & "'"
        Datos.Sql(Sql, "", False, True)

        Abriendo.Text = "Nueva versión " & Nueva_Version & " actualizada"
        Application.DoEvents()

    End Sub

    Public Sub Version_257_258()
        '-------------------------
        'De : 257 A 258
        '-------------------------
        Dim Nueva_Version As String
        Dim Num_Nueva As Integer
        Dim Sql As String

        Num_Nueva = CInt(Val(Mid$(MiVersion, 3, 3)) + 1)
        Nueva_Version = Mid$(MiVersion, 1, 2) + Format(Num_Nueva, "000")

        Sql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(Sql, "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & Nueva_Version & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") " & "Actualizando versión " & MiVersion & " a " & Nueva_Version & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        ' Neither FRMUSU nor CAJUSU is filled for existing USU rows afterwards, unlike flag
        ' columns in other steps that are followed by an UPDATE.
        Sql = "ALTER TABLE USU ADD FRMUSU CHAR(10)"
        Sql = Arregla_Sql(Sql)
        Datos.Sql(Sql, "", False, True)

        Sql = "ALTER TABLE USU ADD CAJUSU DECIMAL"
        Sql = Arregla_Sql(Sql)
        Datos.Sql(Sql, "", False, True)

        MiVersion = Nueva_Version
        Sql = "UPDATE VERSION SET VER = '" & Nueva_Version & "'"
        Datos.Sql(Sql, "", False, True)

        Abriendo.Text = "Nueva versión " & Nueva_Version & " actualizada"
        Application.DoEvents()

    End Sub

    Public Sub Version_256_257()
        '-------------------------
        'De : 256 A 257
        '-------------------------
        Dim Nueva_Version As String
        Dim Num_Nueva As Integer
        Dim Sql As String

        Num_Nueva = CInt(Val(Mid$(MiVersion, 3, 3)) + 1)
        Nueva_Version = Mid$(MiVersion, 1, 2) + Format(Num_Nueva, "000")

        Sql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(Sql, "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & Nueva_Version & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") " & "Actualizando versión " & MiVersion & " a " & Nueva_Version & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        ' This step adds two ENTFARM columns and one CPP date column. None of them is followed by
        ' an UPDATE, so existing rows keep whatever the engine stores in a newly added column.
        Sql = "ALTER TABLE ENTFARM ADD MAXENTFARM DECIMAL"
        Sql = Arregla_Sql(Sql)
        Datos.Sql(Sql, "", False, True)

        Sql = "ALTER TABLE ENTFARM ADD FIJENTFARM DECIMAL"
        Sql = Arregla_Sql(Sql)
        Datos.Sql(Sql, "", False, True)

        Sql = "ALTER TABLE CPP ADD FENVCPP DATE"
        Sql = Arregla_Sql(Sql)
        Datos.Sql(Sql, "", False, True)

        MiVersion = Nueva_Version
        Sql = "UPDATE VERSION SET VER = '" & Nueva_Version & "'"
        Datos.Sql(Sql, "", False, True)

        Abriendo.Text = "Nueva versión " & Nueva_Version & " actualizada"
        Application.DoEvents()

    End Sub

    Public Sub Version_255_256()
        '-------------------------
        'De : 255 A 256
        '-------------------------
        Dim Nueva_Version As String
        Dim Num_Nueva As Integer
        Dim Sql As String

        Num_Nueva = CInt(Val(Mid$(MiVersion, 3, 3)) + 1)
        Nueva_Version = Mid$(MiVersion, 1, 2) + Format(Num_Nueva, "000")

        Sql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(Sql, "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & Nueva_Version & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") " & "Actualizando versión " & MiVersion & " a " & Nueva_Version & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        ' No statement runs here before the version update, so this step only moves the stored
        ' version forward, for example from AB255 to AB256.
        If Iniciando7 Then On Error Resume Next

        MiVersion = Nueva_Version
        Sql = "UPDATE VERSION SET VER = '" & Nueva_Version & "'"
        Datos.Sql(Sql, "", False, True)

        Abriendo.Text = "Nueva versión " & Nueva_Version & " actualizada"
        Application.DoEvents()

    End Sub

    Public Sub Version_254_255()
        '-------------------------
        'De : 254 A 255
        '-------------------------
        Dim Nueva_Version As String
        Dim Num_Nueva As Integer
        Dim Sql As String

        Num_Nueva = CInt(Val(Mid$(MiVersion, 3, 3)) + 1)
        Nueva_Version = Mid$(MiVersion, 1, 2) + Format(Num_Nueva, "000")

        Sql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(Sql, "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & Nueva_Version & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") " & "Actualizando versión " & MiVersion & " a " & Nueva_Version & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        ' Each flag column added in this step (BLQEMAE, AUTCPP, TICPCLI) is set to 'N' for every
        ' existing row immediately after its ALTER. FALDPP and FECACPP get no such UPDATE.
        Sql = "ALTER TABLE MAE ADD BLQEMAE CHAR(1)"
        Sql = Arregla_Sql(Sql)
        Datos.Sql(Sql, "", False, True)
        Sql = "UPDATE MAE SET BLQEMAE = 'N'"
        Datos.Sql(Sql, "", False, True)

        Sql = "ALTER TABLE DPP ADD FALDPP DECIMAL"
        Sql = Arregla_Sql(Sql)
        Datos.Sql(Sql, "", False, True)

        Sql = "ALTER TABLE CPP ADD AUTCPP CHAR(1)"
        Sql = Arregla_Sql(Sql)
        Datos.Sql(Sql, "", False, True)
        Sql = "UPDATE CPP SET AUTCPP = 'N'"
        Datos.Sql(Sql, "", False, True)
        ' FECACPP is added after AUTCPP has been filled. The two CPP changes do not depend on each
        ' other.
        Sql = "ALTER TABLE CPP ADD FECACPP DATE"
        Sql = Arregla_Sql(Sql)
        Datos.Sql(Sql, "", False, True)


        Sql = "ALTER TABLE CLI ADD TICPCLI CHAR(1)"
        Sql = Arregla_Sql(Sql)
        Datos.Sql(Sql, "", False, True)
        Sql = "UPDATE CLI SET TICPCLI = 'N'"
        Datos.Sql(Sql, "", False, True)


        MiVersion = Nueva_Version
        Sql = "UPDATE VERSION SET VER = '" & Nueva_Version & "'"
        Datos.Sql(Sql, "", False, True)

        Abriendo.Text = "Nueva versión " & Nueva_Version & " actualizada"
        Application.DoEvents()

    End Sub

    Public Sub Version_253_254()
        '-------------------------
        'De : 253 A 254
        '-------------------------
        Dim Nueva_Version As String
        Dim Num_Nueva As Integer
        Dim Sql As String

        Num_Nueva = CInt(Val(Mid$(MiVersion, 3, 3)) + 1)
        Nueva_Version = Mid$(MiVersion, 1, 2) + Format(Num_Nueva, "000")

        Sql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(Sql, "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & Nueva_Version & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") " & "Actualizando versión " & MiVersion & " a " & Nueva_Version & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        ' IMP3ART is zeroed and FAC3ART set to 'N' across every ART row right after each column is
        ' added. Each UPDATE relies on the ALTER just before it having created the column.
        Sql = "ALTER TABLE ART ADD IMP3ART DECIMAL"
        Sql = Arregla_Sql(Sql)
        Datos.Sql(Sql, "", False, True)
        Sql = "UPDATE ART SET IMP3ART = 0"
        Datos.Sql(Sql, "", False, True)

        Sql = "ALTER TABLE ART ADD FAC3ART CHAR(1)"
        Sql = Arregla_Sql(Sql)
        Datos.Sql(Sql, "", False, True)
        Sql = "UPDATE ART SET FAC3ART = 'N'"
        Datos.Sql(Sql, "", False, True)

        MiVersion = Nueva_Version
        Sql = "UPDATE VERSION SET VER = '" & Nueva_Version & "'"
        Datos.Sql(Sql, "", False, True)

        Abriendo.Text = "Nueva versión " & Nueva_Version & " actualizada"
        Application.DoEvents()

    End Sub


    Public Sub Version_252_253()
        '-------------------------
        'De : 252 A 253
        '-------------------------
        Dim Nueva_Version As String
        Dim Num_Nueva As Integer
        Dim Sql As String

        Num_Nueva = CInt(Val(Mid$(MiVersion, 3, 3)) + 1)
        Nueva_Version = Mid$(MiVersion, 1, 2) + Format(Num_Nueva, "000")

        Sql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(Sql, "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & Nueva_Version & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") " & "Actualizando versión " & MiVersion & " a " & Nueva_Version & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        ' This rewrites only the description of the AVIEXINEG parameter. Its value in VALPAR is
        ' left unchanged.
        Sql = "UPDATE PAR SET NOMPAR = 'Tanto por cien de negativos en existencias (100 no avisa)' WHERE CODPAR = 'AVIEXINEG'"
        Datos.Sql(Sql, "", False, True)

        ' VALPAR is widened to CHAR(150) through Arregla_Sql. The description update above touches
        ' a different column, so the two statements do not depend on each other.
        Sql = "ALTER TABLE PAR ALTER COLUMN VALPAR CHAR(150)"
        Sql = Arregla_Sql(Sql)
        Datos.Sql(Sql, "", False, True)

        MiVersion = Nueva_Version
        Sql = "UPDATE VERSION SET VER = '" & Nueva_Version & "'"
        Datos.Sql(Sql, "", False, True)

        Abriendo.Text = "Nueva versión " & Nueva_Version & " actualizada"
        Application.DoEvents()

    End Sub


    Public Sub Version_251_252()
        '-------------------------
        'De : 251 A 252
        '-------------------------
        Dim Nueva_Version As String
        Dim Num_Nueva As Integer
        Dim Sql As String
        ' itx is a Short, which covers the loop range 1902 to 3000.
        Dim itx As Short
        Dim Ds As DataSet

        Num_Nueva = CInt(Val(Mid$(MiVersion, 3, 3)) + 1)
        Nueva_Version = Mid$(MiVersion, 1, 2) + Format(Num_Nueva, "000")


        Sql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(Sql, "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & Nueva_Version & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") " & "Actualizando versión " & MiVersion & " a " & Nueva_Version & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next
        ' The loop scans DRNACU values from 1902 upward with one SELECT per value and stops at the
        ' first number no ACU row uses. For example, if 1902 and 1903 are taken, a counter with
        ' NUMACU 0 and description SERIE-CFP-I is inserted with DRNACU 1904. If all 1099 values up
        ' to 3000 are in use, no counter is inserted.
        For itx = 1902 To 3000
            Sql = "SELECT * FROM ACU WHERE DRNACU = " & CStr(itx)
            Ds = Datos.Sel(Sql, "", "", False, False, "", "", False)
            If Ds.Tables(0).Rows.Count = 0 Then
                Sql = "INSERT INTO ACU (NUMACU,DESACU,DRNACU) VALUES (0,'SERIE-CFP-I'," & CStr(itx) & ")"
                Datos.Sql(Sql, "", False, True)
                Exit For
            End If
        Next itx

        ' The IMPCONT parameter is inserted for XTODOS with value 'N' whether or not the loop
        ' above found a free DRNACU number, and without a prior SELECT.
        Sql = "INSERT INTO PAR (CODPAR,USUPAR,VALPAR,NOMPAR) VALUES ('IMPCONT','XTODOS','N','Utiliza contador SERIE-CFP-I para facturas importación (S/N)')"
        Datos.Sql(Sql, "", False, True)


        ' As in the other steps, MiVersion changes before the VERSION row is rewritten without the
        ' X prefix.
        MiVersion = Nueva_Version
        Sql = "UPDATE VERSION SET VER = '" & Nueva_Version & "'"
        Datos.Sql(Sql, "", False, True)

        ' The final label text drops the catalog name shown while the step was running.
        Abriendo.Text = "Nueva versión " & Nueva_Version & " actualizada"
        Application.DoEvents()

    End Sub


End Class
