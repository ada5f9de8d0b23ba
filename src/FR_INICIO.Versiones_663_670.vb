' Each Version_ method moves the database forward by one version step, applying schema or data
' changes and then recording the new version. Every method follows the same path: it derives the
' target version from MiVersion, marks the VERSION row with an "X" prefix, logs through Depura,
' shows progress in Abriendo, runs its step, then stores the target in both MiVersion and VERSION.
' The target comes from MiVersion, not from the method's name, so the calling order decides which
' version each step records. SqlServer selects engine-specific statements, and Iniciando7 decides
' whether a failing statement stops the step.
Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

    Sub Version_669_670()
        Dim Ver1 As String, VerA As Integer
        ' Characters 3 to 5 of MiVersion are the step number and the first two are kept as a
        ' prefix. For example, "01669" gives Val("669") + 1 = 670 and Ver1 = "01670". A
        ' non-numeric middle gives Val = 0, so the target becomes "01001". "999" becomes "1000",
        ' which makes Ver1 six characters long.
        VerA = Val(Mid(MiVersion, 3, 3)) + 1
        Ver1 = Mid(MiVersion, 1, 2) & Format(VerA, "000")
        ' The stored version is prefixed with X before any change is made. If the step stops
        ' before the final UPDATE, VERSION keeps the X-marked old value instead of a version whose
        ' changes were not fully applied.
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
        Depura("Actualizando versión " & MiVersion & " a " & Ver1 & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Ver1 & ". Espere..."
        Cursor.Current = Cursors.WaitCursor : Application.DoEvents()
        ' When Iniciando7 is set, a failing statement is skipped and the step still reaches the
        ' version update. When it is not set, the error leaves the method and VERSION stays
        ' X-marked.
        If Iniciando7 Then On Error Resume Next

        Dim Rs As DataSet, Rs1 As DataSet, Rw As DataRow, BorrarX As Boolean
        ' Removes each CRC series whose counter is unused. The counter is looked up in ACU by the
        ' third character of the series code; for example, code "AB7" maps to DESACU
        ' 'SERIE-CRC-7'. A series is deleted when no ACU row matches or the first match has NUMACU
        ' = 0, and only that first match is checked.
        Rs = Sel("SELECT * FROM SERCRC")
        For Each Rw In Rs.Tables(0).Rows
            Rs1 = Sel("SELECT * FROM ACU WHERE DESACU = 'SERIE-CRC-" & Mid(Rw!CODSERCRC, 3, 1) & "'")
            BorrarX = True
            If Rs1.Tables(0).Rows.Count <> 0 Then
                If Rs1.Tables(0).Rows(0)!NUMACU <> 0 Then BorrarX = False
            End If
            If BorrarX = True Then
                Sql("DELETE FROM SERCRC WHERE CODSERCRC = '" & Rw!CODSERCRC & "'")
            End If
        Next

        ' Same rule for SERCPC: keep the series only if its ACU counter 'SERIE-CPC-' plus the
        ' third code character exists and is nonzero.
        Rs = Sel("SELECT * FROM SERCPC")
        For Each Rw In Rs.Tables(0).Rows
            Rs1 = Sel("SELECT * FROM ACU WHERE DESACU = 'SERIE-CPC-" & Mid(Rw!CODSERCPC, 3, 1) & "'")
            BorrarX = True
            If Rs1.Tables(0).Rows.Count <> 0 Then
                If Rs1.Tables(0).Rows(0)!NUMACU <> 0 Then BorrarX = False
            End If
            If BorrarX = True Then
                Sql("DELETE FROM SERCPC WHERE CODSERCPC = '" & Rw!CODSERCPC & "'")
            End If
        Next

        ' Same counter check and deletion for SERCAC, against 'SERIE-CAC-' counters.
        Rs = Sel("SELECT * FROM SERCAC")
        For Each Rw In Rs.Tables(0).Rows
            Rs1 = Sel("SELECT * FROM ACU WHERE DESACU = 'SERIE-CAC-" & Mid(Rw!CODSERCAC, 3, 1) & "'")
            BorrarX = True
            If Rs1.Tables(0).Rows.Count <> 0 Then
                If Rs1.Tables(0).Rows(0)!NUMACU <> 0 Then BorrarX = False
            End If
            If BorrarX = True Then
                Sql("DELETE FROM SERCAC WHERE CODSERCAC = '" & Rw!CODSERCAC & "'")
            End If
        Next

        ' Same counter check and deletion for SERCFC, against 'SERIE-CFC-' counters.
        Rs = Sel("SELECT * FROM SERCFC")
        For Each Rw In Rs.Tables(0).Rows
            Rs1 = Sel("SELECT * FROM ACU WHERE DESACU = 'SERIE-CFC-" & Mid(Rw!CODSERCFC, 3, 1) & "'")
            BorrarX = True
            If Rs1.Tables(0).Rows.Count <> 0 Then
                If Rs1.Tables(0).Rows(0)!NUMACU <> 0 Then BorrarX = False
            End If
            If BorrarX = True Then
                Sql("DELETE FROM SERCFC WHERE CODSERCFC = '" & Rw!CODSERCFC & "'")
            End If
        Next

        ' Same counter check and deletion for SERCRP, against 'SERIE-CRP-' counters.
        Rs = Sel("SELECT * FROM SERCRP")
        For Each Rw In Rs.Tables(0).Rows
            Rs1 = Sel("SELECT * FROM ACU WHERE DESACU = 'SERIE-CRP-" & Mid(Rw!CODSERCRP, 3, 1) & "'")
            BorrarX = True
            If Rs1.Tables(0).Rows.Count <> 0 Then
                If Rs1.Tables(0).Rows(0)!NUMACU <> 0 Then BorrarX = False
            End If
            If BorrarX = True Then
                Sql("DELETE FROM SERCRP WHERE CODSERCRP = '" & Rw!CODSERCRP & "'")
            End If
        Next

        ' Same counter check and deletion for SERCPP, against 'SERIE-CPP-' counters.
        Rs = Sel("SELECT * FROM SERCPP")
        For Each Rw In Rs.Tables(0).Rows
            Rs1 = Sel("SELECT * FROM ACU WHERE DESACU = 'SERIE-CPP-" & Mid(Rw!CODSERCPP, 3, 1) & "'")
            BorrarX = True
            If Rs1.Tables(0).Rows.Count <> 0 Then
                If Rs1.Tables(0).Rows(0)!NUMACU <> 0 Then BorrarX = False
            End If
            If BorrarX = True Then
                Sql("DELETE FROM SERCPP WHERE CODSERCPP = '" & Rw!CODSERCPP & "'")
            End If
        Next

        ' Same counter check and deletion for SERCAP, against 'SERIE-CAP-' counters.
        Rs = Sel("SELECT * FROM SERCAP")
        For Each Rw In Rs.Tables(0).Rows
            Rs1 = Sel("SELECT * FROM ACU WHERE DESACU = 'SERIE-CAP-" & Mid(Rw!CODSERCAP, 3, 1) & "'")
            BorrarX = True
            If Rs1.Tables(0).Rows.Count <> 0 Then
                If Rs1.Tables(0).Rows(0)!NUMACU <> 0 Then BorrarX = False
            End If
            If BorrarX = True Then
                Sql("DELETE FROM SERCAP WHERE CODSERCAP = '" & Rw!CODSERCAP & "'")
            End If
        Next

        ' Same counter check for SERCFP, except for one code that is kept regardless.
        Rs = Sel("SELECT * FROM SERCFP")
        For Each Rw In Rs.Tables(0).Rows
            Rs1 = Sel("SELECT * FROM ACU WHERE DESACU = 'SERIE-CFP-" & Mid(Rw!CODSERCFP, 3, 1) & "'")
            BorrarX = True
            If Rs1.Tables(0).Rows.Count <> 0 Then
                If Rs1.Tables(0).Rows(0)!NUMACU <> 0 Then BorrarX = False
            End If
            ' Series "FAG" is never deleted, even when its counter is missing or zero; this
            ' override is applied after the counter check.
            If Rw!CODSERCFP = "FAG" Then BorrarX = False
            If BorrarX = True Then
                Sql("DELETE FROM SERCFP WHERE CODSERCFP = '" & Rw!CODSERCFP & "'")
            End If
        Next

        ' MiVersion is updated before VERSION so that the next Version_ call computes its target
        ' from this step's result.
        MiVersion = Ver1
        Sql("UPDATE VERSION SET VER = '" & Ver1 & "'")
        Abriendo.Text = "Nueva versión " & Ver1 & " actualizada"
        Application.DoEvents()
    End Sub

    Sub Version_668_669()
        Dim Ver1 As String, VerA As Integer
        VerA = Val(Mid(MiVersion, 3, 3)) + 1
        Ver1 = Mid(MiVersion, 1, 2) & Format(VerA, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
        Depura("Actualizando versión " & MiVersion & " a " & Ver1 & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Ver1 & ". Espere..."
        Cursor.Current = Cursors.WaitCursor : Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        ' On SQL Server existing ART rows receive DIPART = 1 through the default. On the other
        ' engine the column is nullable with no default, so existing rows get NULL there.
        If SqlServer Then
            Sql(Arregla_Sql("ALTER TABLE ART ADD DIPART INTEGER NOT NULL DEFAULT 1"))
        Else
            Sql(Arregla_Sql("ALTER TABLE ART ADD DIPART INTEGER"))
        End If

        MiVersion = Ver1
        Sql("UPDATE VERSION SET VER = '" & Ver1 & "'")
        Abriendo.Text = "Nueva versión " & Ver1 & " actualizada"
        Application.DoEvents()
    End Sub

    Sub Version_667_668()
        Dim Ver1 As String, VerA As Integer
        VerA = Val(Mid(MiVersion, 3, 3)) + 1
        Ver1 = Mid(MiVersion, 1, 2) & Format(VerA, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
        Depura("Actualizando versión " & MiVersion & " a " & Ver1 & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Ver1 & ". Espere..."
        Cursor.Current = Cursors.WaitCursor : Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        ' The SQL Server branch makes the new columns NOT NULL with defaults (empty strings and
        ' 'N'); the other branch adds them nullable without defaults.
        If SqlServer Then
            Sql(Arregla_Sql("ALTER TABLE CCO ADD SRECCO VARCHAR(30) NOT NULL DEFAULT ''"))
            Sql(Arregla_Sql("ALTER TABLE CCO ADD NRECCO VARCHAR(30) NOT NULL DEFAULT ''"))
            Sql(Arregla_Sql("ALTER TABLE MAQ ADD TACMAQ CHAR(1) NOT NULL DEFAULT 'N'"))
        Else
            Sql(Arregla_Sql("ALTER TABLE CCO ADD SRECCO VARCHAR(30)"))
            Sql(Arregla_Sql("ALTER TABLE CCO ADD NRECCO VARCHAR(30)"))
            Sql(Arregla_Sql("ALTER TABLE MAQ ADD TACMAQ CHAR(1)"))
        End If

        ' These three columns are added the same way on both engines, nullable and without
        ' defaults.
        Sql(Arregla_Sql("ALTER TABLE CCO ADD VD0CCO CHAR(3)"))
        Sql(Arregla_Sql("ALTER TABLE CCO ADD VD1CCO CHAR(1)"))
        Sql(Arregla_Sql("ALTER TABLE CCO ADD VD2CCO INTEGER"))

        MiVersion = Ver1
        Sql("UPDATE VERSION SET VER = '" & Ver1 & "'")
        Abriendo.Text = "Nueva versión " & Ver1 & " actualizada"
        Application.DoEvents()
    End Sub

    Sub Version_666_667()
        Dim Ver1 As String, VerA As Integer
        VerA = Val(Mid(MiVersion, 3, 3)) + 1
        Ver1 = Mid(MiVersion, 1, 2) & Format(VerA, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
        Depura("Actualizando versión " & MiVersion & " a " & Ver1 & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Ver1 & ". Espere..."
        Cursor.Current = Cursors.WaitCursor : Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        ' The only changes in this step are two nullable columns added to ENV.
        Sql(Arregla_Sql("ALTER TABLE ENV ADD EMAENV VARCHAR(50)"))
        Sql(Arregla_Sql("ALTER TABLE ENV ADD WEBENV VARCHAR(50)"))

        MiVersion = Ver1
        Sql("UPDATE VERSION SET VER = '" & Ver1 & "'")
        Abriendo.Text = "Nueva versión " & Ver1 & " actualizada"
        Application.DoEvents()
    End Sub

    Sub Version_665_666()
        Dim Ver1 As String, VerA As Integer
        VerA = Val(Mid(MiVersion, 3, 3)) + 1
        Ver1 = Mid(MiVersion, 1, 2) & Format(VerA, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
        Depura("Actualizando versión " & MiVersion & " a " & Ver1 & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Ver1 & ". Espere..."
        Cursor.Current = Cursors.WaitCursor : Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        ' The only change in this step is one nullable date column added to CFP.
        Sql(Arregla_Sql("ALTER TABLE CFP ADD FECEMICFP DATE"))

        MiVersion = Ver1
        Sql("UPDATE VERSION SET VER = '" & Ver1 & "'")
        Abriendo.Text = "Nueva versión " & Ver1 & " actualizada"
        Application.DoEvents()
    End Sub

    Sub Version_664_665()
        Dim Ver1 As String, VerA As Integer
        VerA = Val(Mid(MiVersion, 3, 3)) + 1
        Ver1 = Mid(MiVersion, 1, 2) & Format(VerA, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
        Depura("Actualizando versión " & MiVersion & " a " & Ver1 & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Ver1 & ". Espere..."
        Cursor.Current = Cursors.WaitCursor : Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        ' Both branches set UNICAJPART to 1 where it is NULL or 0. SQL Server folds NULL into 0
        ' with ISNULL, and the other branch tests both conditions explicitly.
        If SqlServer Then
            Sql("UPDATE ART SET UNICAJPART = 1 WHERE ISNULL(UNICAJPART,0) = 0")
        Else
            Sql("UPDATE ART SET UNICAJPART = 1 WHERE UNICAJPART IS NULL OR UNICAJPART = 0")
        End If

        If SqlServer Then
            ' The OBJECT_ID test skips the ALTER if the constraint already exists, so repeating
            ' the step does not fail here. WITH NOCHECK leaves existing DCOR rows unvalidated
            ' against DCO, and new rows are checked. This constraint is added only on SQL Server.
            Sql("IF OBJECT_ID('FK_DCOR_DCO','F') IS NULL ALTER TABLE DCOR WITH NOCHECK ADD CONSTRAINT FK_DCOR_DCO FOREIGN KEY (CCODESDCOR,FASDESDCOR) REFERENCES DCO (CCODCO,FASDCO)       ON DELETE NO ACTION ON UPDATE NO ACTION ")
        End If

        MiVersion = Ver1
        Sql("UPDATE VERSION SET VER = '" & Ver1 & "'")
        Abriendo.Text = "Nueva versión " & Ver1 & " actualizada"
        Application.DoEvents()
    End Sub

    Sub Version_663_664()
        Dim Ver1 As String, VerA As Integer
        VerA = Val(Mid(MiVersion, 3, 3)) + 1
        Ver1 = Mid(MiVersion, 1, 2) & Format(VerA, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
        Depura("Actualizando versión " & MiVersion & " a " & Ver1 & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Ver1 & ". Espere..."
        Cursor.Current = Cursors.WaitCursor : Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        If SqlServer Then
            Sql(Arregla_Sql("ALTER TABLE CLI ADD IMPFACCLI CHAR(1) NOT NULL DEFAULT 'S'"))
        Else
            Sql(Arregla_Sql("ALTER TABLE CLI ADD IMPFACCLI CHAR(1)"))
        End If
        ' Every CLI row is set to 'S' on both engines. This gives existing rows the same value the
        ' SQL Server default would, including rows on the engine where the column has no default.
        Sql("UPDATE CLI SET IMPFACCLI = 'S'")

        MiVersion = Ver1
        Sql("UPDATE VERSION SET VER = '" & Ver1 & "'")
        Abriendo.Text = "Nueva versión " & Ver1 & " actualizada"
        Application.DoEvents()
    End Sub

End Class
