' Upgrades the database schema one version step at a time, with one method for each step from 153
' through 157. Each method works the same way: it derives the target version from MiVersion,
' stamps the VERSION table with an X-prefixed marker, runs its schema statements through Sql, then
' writes the new version and updates MiVersion. While a step runs, the stored version differs from
' any plain version number, so an interrupted step is visible in VERSION. Progress appears in the
' Abriendo label, and Application.DoEvents lets it repaint before the blocking SQL work starts.
Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

#Region "Versiones"
    Sub Version_156_157()
        'Si la versión es la 156 pasamos a la 157
        Dim NewVersion As String
        Dim VerNum As Integer
        ' The target version is computed from MiVersion, not fixed by the method name. For
        ' example, "AB156" gives Mid(3,3) = "156", plus one is 157, and the result is "AB" & "157"
        ' = "AB157".
        VerNum = Val(Mid(MiVersion, 3, 3)) + 1
        NewVersion = Mid(MiVersion, 1, 2) & Format(VerNum, "000")
        ' Until the final UPDATE at the end of the method, VER holds "X" & the old version, which
        ' marks the step as in progress.
        Dim SQ As String = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Sql(SQ, "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & NewVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        ' When Iniciando7 is set, any failing statement below is skipped and the upgrade goes on.
        ' For example, adding a column that already exists does not stop the step.
        If Iniciando7 Then
            On Error Resume Next
        End If
        '//// AQUI VAN LOS CAMBIOS //////////
        Dim S As String
        S = "ALTER TABLE ART ADD FEAART DATE"
        Sql(Arregla_Sql(S), "", False, True)
        S = "ALTER TABLE ART ADD FEBART DATE"
        Sql(Arregla_Sql(S), "", False, True)
        S = "ALTER TABLE ART ADD CETART CHAR(10)"
        Sql(Arregla_Sql(S), "", False, True)
        S = "ALTER TABLE ART ADD PUNART DECIMAL"
        Sql(Arregla_Sql(S), "", False, True)
        S = "ALTER TABLE FPA ADD DEIFPA CHAR(100)"
        Sql(Arregla_Sql(S), "", False, True)
        S = "ALTER TABLE FPA ADD DPPFPA DECIMAL"
        Sql(Arregla_Sql(S), "", False, True)
        ' SUBART is dropped and added again as CHAR(10), so every article starts with an empty
        ' SUBART. The loop below then fills it from the family data.
        S = "ALTER TABLE ART DROP COLUMN SUBART"
        Sql(Arregla_Sql(S), "", False, True)
        S = "ALTER TABLE ART ADD SUBART CHAR(10)"
        Sql(Arregla_Sql(S), "", False, True)
        ' SUB is recreated empty, so the only rows it will hold are the ones the loop inserts.
        S = "DROP TABLE SUB"
        Sql(Arregla_Sql(S), "", False, True)
        S = "CREATE TABLE SUB ( CODSUB CHAR(10),  NOMSUB CHAR(60))"
        Sql(Arregla_Sql(S), "", False, True)
        ' The unique index on CODSUB is why each INSERT below is preceded by a DELETE of the same
        ' code.
        SQ = "CREATE UNIQUE INDEX [I_SUB] ON [SUB]([CODSUB])"
        Sql(SQ, "", False, True)
        'Cargamos las subfamilias en las agrupaciones y cambiamos el código del articulo para incluir la subfamilia
        Dim DSt As DataSet
        Dim DRw As DataRow
        ' Only families with a group code or a subfamily code are read, so families with neither
        ' keep an empty SUBART.
        SQ = "SELECT * FROM FAM WHERE GRUFAM > '' OR SUBFAM > ''"
        DSt = Sel(SQ, "", "", False, False, "", "", False)
        For Each DRw In DSt.Tables(0).Rows
            ' A group code becomes a SUB entry by itself. If several families share the group,
            ' delete-then-insert leaves a single row, named from whichever family is processed
            ' last.
            If Not Nada(DRw("GRUFAM"), False) Then
                SQ = "DELETE FROM SUB WHERE CODSUB = '" & Cadena(DRw("GRUFAM")) & "'"
                Sql(SQ, "", False, True)
                SQ = "INSERT INTO SUB (CODSUB, NOMSUB) VALUES ('" & Cadena(DRw("GRUFAM")) & "','" & Cadena(DRw("NGRFAM")) & " ')"
                Sql(SQ, "", False, True)
                ' Articles whose FAMART equals this family's CODFAM get SUBART set to the group
                ' and subfamily codes joined. CODFAM is inserted without quotes, so it is compared
                ' as a number.
                SQ = "UPDATE ART SET SUBART = '" & Cadena(DRw("GRUFAM")) & Cadena(DRw("SUBFAM")) & "' WHERE FAMART = " & DRw("CODFAM")
                Sql(SQ, "", False, True)
            End If
            If Not Nada(DRw("SUBFAM"), False) Then
                ' The subfamily entry is keyed by the joined codes. For example, GRUFAM "A1" with
                ' SUBFAM "03" gives CODSUB "A103", with NOMSUB built from the group name, a space
                ' and the subfamily name.
                SQ = "DELETE FROM SUB WHERE CODSUB = '" & Cadena(DRw("GRUFAM")) & Cadena(DRw("SUBFAM")) & "'"
                Sql(SQ, "", False, True)
                SQ = "INSERT INTO SUB (CODSUB, NOMSUB) VALUES ('" & Cadena(DRw("GRUFAM")) & Cadena(DRw("SUBFAM")) & "','" & Cadena(DRw("NGRFAM")) & " " & Cadena(DRw("NSUFAM")) & " ')"
                Sql(SQ, "", False, True)
                ' This writes the same SUBART value as the group branch does, so a family with
                ' both codes ends with the same result either way.
                SQ = "UPDATE ART SET SUBART = '" & Cadena(DRw("GRUFAM")) & Cadena(DRw("SUBFAM")) & "' WHERE FAMART = " & DRw("CODFAM")
                Sql(SQ, "", False, True)
            End If
        Next
        ' MiVersion is only advanced after all the changes, so any later step reads the new
        ' version as its starting point.
        MiVersion = NewVersion
        SQ = "UPDATE VERSION SET VER = '" & NewVersion & "'"
        Sql(SQ, "", False, True)
        Abriendo.Text = "Nueva versión " & NewVersion & " actualizada"
        Application.DoEvents()
    End Sub
    Sub Version_155_156()
        'Si la versión es la 155 pasamos a la 156
        Dim NewVersion As String
        Dim VerNum As Integer
        VerNum = Val(Mid(MiVersion, 3, 3)) + 1
        NewVersion = Mid(MiVersion, 1, 2) & Format(VerNum, "000")
        Dim SQ As String = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Sql(SQ, "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & NewVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If
        '//// AQUI VAN LOS CAMBIOS //////////
        Dim S As String
        ' These four statements add four decimal columns to MODE. No data is copied into them.
        S = "ALTER TABLE MODE ADD MG1MODE DECIMAL"
        Sql(Arregla_Sql(S), "", False, True)
        S = "ALTER TABLE MODE ADD MG2MODE DECIMAL"
        Sql(Arregla_Sql(S), "", False, True)
        S = "ALTER TABLE MODE ADD MG3MODE DECIMAL"
        Sql(Arregla_Sql(S), "", False, True)
        S = "ALTER TABLE MODE ADD MG4MODE DECIMAL"
        Sql(Arregla_Sql(S), "", False, True)
        MiVersion = NewVersion
        SQ = "UPDATE VERSION SET VER = '" & NewVersion & "'"
        Sql(SQ, "", False, True)
        Abriendo.Text = "Nueva versión " & NewVersion & " actualizada"
        Application.DoEvents()
    End Sub
    Sub Version_154_155()
        'Si la versión es la 154 pasamos a la 155
        Dim NewVersion As String
        Dim VerNum As Integer
        VerNum = Val(Mid(MiVersion, 3, 3)) + 1
        NewVersion = Mid(MiVersion, 1, 2) & Format(VerNum, "000")
        Dim SQ As String = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Sql(SQ, "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & NewVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If
        '//// AQUI VAN LOS CAMBIOS //////////
        Dim S As String
        ' Two DDCTC columns are removed and a CHAR(25) column is added. Any data in the dropped
        ' columns is lost.
        S = "ALTER TABLE DDCTC DROP COLUMN SERODDCTC"
        Sql(Arregla_Sql(S), "", False, True)
        S = "ALTER TABLE DDCTC DROP COLUMN NUMODDCTC"
        Sql(Arregla_Sql(S), "", False, True)
        S = "ALTER TABLE DDCTC ADD VDLDDCTC CHAR(25)"
        Sql(Arregla_Sql(S), "", False, True)
        MiVersion = NewVersion
        SQ = "UPDATE VERSION SET VER = '" & NewVersion & "'"
        Sql(SQ, "", False, True)
        Abriendo.Text = "Nueva versión " & NewVersion & " actualizada"
        Application.DoEvents()
    End Sub
    Sub Version_153_154()
        'Si la versión es la 153 pasamos a la 154
        Dim NewVersion As String
        Dim VerNum As Integer
        VerNum = Val(Mid(MiVersion, 3, 3)) + 1
        NewVersion = Mid(MiVersion, 1, 2) & Format(VerNum, "000")
        Dim SQ As String = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Sql(SQ, "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & NewVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If
        '//// AQUI VAN LOS CAMBIOS //////////
        Dim S As String
        'Eliminamos todos los datos personalizados
        S = "ALTER TABLE DDCTC DROP COLUMN F01DDCTC"
        ' The twenty numbered DDCTC columns, F01 through F20, are dropped one statement at a time.
        ' With Iniciando7 set, a column that is already missing does not stop the remaining drops.
        Sql(Arregla_Sql(S), "", False, True)
        S = "ALTER TABLE DDCTC DROP COLUMN F02DDCTC"
        Sql(Arregla_Sql(S), "", False, True)
        S = "ALTER TABLE DDCTC DROP COLUMN F03DDCTC"
        Sql(Arregla_Sql(S), "", False, True)
        S = "ALTER TABLE DDCTC DROP COLUMN F04DDCTC"
        Sql(Arregla_Sql(S), "", False, True)
        S = "ALTER TABLE DDCTC DROP COLUMN F05DDCTC"
        Sql(Arregla_Sql(S), "", False, True)
        S = "ALTER TABLE DDCTC DROP COLUMN F06DDCTC"
        Sql(Arregla_Sql(S), "", False, True)
        S = "ALTER TABLE DDCTC DROP COLUMN F07DDCTC"
        Sql(Arregla_Sql(S), "", False, True)
        S = "ALTER TABLE DDCTC DROP COLUMN F08DDCTC"
        Sql(Arregla_Sql(S), "", False, True)
        S = "ALTER TABLE DDCTC DROP COLUMN F09DDCTC"
        Sql(Arregla_Sql(S), "", False, True)
        S = "ALTER TABLE DDCTC DROP COLUMN F10DDCTC"
        Sql(Arregla_Sql(S), "", False, True)
        S = "ALTER TABLE DDCTC DROP COLUMN F11DDCTC"
        Sql(Arregla_Sql(S), "", False, True)
        S = "ALTER TABLE DDCTC DROP COLUMN F12DDCTC"
        Sql(Arregla_Sql(S), "", False, True)
        S = "ALTER TABLE DDCTC DROP COLUMN F13DDCTC"
        Sql(Arregla_Sql(S), "", False, True)
        S = "ALTER TABLE DDCTC DROP COLUMN F14DDCTC"
        Sql(Arregla_Sql(S), "", False, True)
        S = "ALTER TABLE DDCTC DROP COLUMN F15DDCTC"
        Sql(Arregla_Sql(S), "", False, True)
        S = "ALTER TABLE DDCTC DROP COLUMN F16DDCTC"
        Sql(Arregla_Sql(S), "", False, True)
        S = "ALTER TABLE DDCTC DROP COLUMN F17DDCTC"
        Sql(Arregla_Sql(S), "", False, True)
        S = "ALTER TABLE DDCTC DROP COLUMN F18DDCTC"
        Sql(Arregla_Sql(S), "", False, True)
        S = "ALTER TABLE DDCTC DROP COLUMN F19DDCTC"
        Sql(Arregla_Sql(S), "", False, True)
        S = "ALTER TABLE DDCTC DROP COLUMN F20DDCTC"
        Sql(Arregla_Sql(S), "", False, True)
        '>>>>> Los albaranes inteligentes
        S = "CREATE TABLE CET ( CODCET CHAR(10),  NOMCET CHAR(50),  TELCET CHAR(15),  TE1CET CHAR(15),  DIRCET CHAR(50),  CPOCET CHAR(5),  POBCET CHAR(30),  PROCET CHAR(30))  "
        Sql(Arregla_Sql(S), "", False, True)
        ' The index statement is passed to Sql directly, without Arregla_Sql, as with the SUB
        ' index.
        SQ = "CREATE UNIQUE INDEX [I_CET] ON [CET]([CODCET])"
        Sql(SQ, "", False, True)
        S = "ALTER TABLE DESCO ADD CARDESCO DECIMAL"
        Sql(Arregla_Sql(S), "", False, True)
        ' Version 154 is recorded only after the column drops, the CET creation and the DESCO
        ' change have all been attempted.
        MiVersion = NewVersion
        SQ = "UPDATE VERSION SET VER = '" & NewVersion & "'"
        Sql(SQ, "", False, True)
        Abriendo.Text = "Nueva versión " & NewVersion & " actualizada"
        Application.DoEvents()
    End Sub
#End Region

End Class
