' Database upgrade steps that each raise the stored schema version by one, named for versions 198
' through 205. Every method follows the same pattern: it derives the next version from MiVersion,
' marks the VERSION table with an X-prefixed copy of the current version, and shows progress in
' the Abriendo label and the Depura log. It then runs its own SQL changes and finally stores the
' new version both in MiVersion and in the VERSION table. The number written comes from MiVersion,
' not from the method name, so the steps must run one after another in ascending order. Calling a
' step twice would advance the version again.
Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

    Sub Version_204_205()
        Dim NueVer As String

        ' Val reads characters 3 to 5 of MiVersion as a number and adds one, so a counter block of
        ' 204 gives 205.
        Dim NueNum As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        ' Keeps the first two characters unchanged and pads the counter back to three digits with
        ' Format "000". For example, 204 becomes the same prefix followed by "205", and 099
        ' becomes "100".
        NueVer = Mid(MiVersion, 1, 2) + Format(NueNum, "000")
        ' Stamps the current version with a leading X before any change runs. If the step stops
        ' partway, the table keeps this marked value instead of the old or the new version.
        Sql("UPDATE VERSION SET VER = 'X" + MiVersion + "'")

        Depura("Actualizando versión " + MiVersion + " a " + NueVer + "(" + Glo_Catalogo + ")")

        Abriendo.Text = "(" + Glo_Catalogo + ") Actualizando versión " + MiVersion + " a " + NueVer + ". Espere..."
        ' Shows the wait cursor and processes pending messages, so the label text is painted
        ' before the SQL work blocks the UI thread.
        Cursor.Current = Cursors.WaitCursor : Application.DoEvents()
        ' Errors are ignored only while Iniciando7 is set. In that case each failing statement,
        ' such as adding a column that already exists, is skipped and the method still reaches the
        ' final version stamp. Otherwise the first error leaves the method with VERSION still
        ' holding the X-marked value.
        If Iniciando7 Then On Error Resume Next

        'Si se actualizan días de encargos debe ser enero 2022
        Sql("UPDATE CFGTAR SET ACCCFGTAR = '(FUN-RECALC-PRE=(FUN-CALC-FECHA=!HOY|-|360)|!HOY|S|||)' WHERE NOMCFGTAR = 'BRALETRO-RECPRE'")

        'Borramos versiones antiguas sin Xml
        Sql("DELETE FROM E01")
        ' No WHERE clause, so every row of E01, E02 and E03 is removed.
        Sql("DELETE FROM E02")
        Sql("DELETE FROM E03")

        'Cambiamos pied5
        Sql("UPDATE CFGRAM SET SELCFGRAM = '*' WHERE FICCFGRAM = 'AGE'")
        ' Sets the SELCFGRAM marker only on the CFGRAM rows for the AGE and BCO files, leaving
        ' other rows as they are.
        Sql("UPDATE CFGRAM SET SELCFGRAM = '*' WHERE FICCFGRAM = 'BCO'")

        'Fecha de vencimiento cobros y pagos
        Sql(Arregla_Sql("ALTER TABLE CRC ADD FECVACRC DATE"))
        ' The same new date column is added to eight tables, one statement per table, so under the
        ' ignore-errors mode one failing table does not stop the others.
        Sql(Arregla_Sql("ALTER TABLE CPC ADD FECVACPC DATE"))
        Sql(Arregla_Sql("ALTER TABLE CAC ADD FECVACAC DATE"))
        Sql(Arregla_Sql("ALTER TABLE CFC ADD FECVACFC DATE"))
        Sql(Arregla_Sql("ALTER TABLE CRP ADD FECVACRP DATE"))
        Sql(Arregla_Sql("ALTER TABLE CPP ADD FECVACPP DATE"))
        Sql(Arregla_Sql("ALTER TABLE CAP ADD FECVACAP DATE"))
        Sql(Arregla_Sql("ALTER TABLE CFP ADD FECVACFP DATE"))

        'Domiccializaciones estado y histórico
        Sql(Arregla_Sql("ALTER TABLE DIE ADD ENTDIE CHAR(4)"))
        Sql(Arregla_Sql("ALTER TABLE DIE ADD SUCDIE CHAR(4)"))
        Sql(Arregla_Sql("ALTER TABLE DIE ADD DIGDIE CHAR(2)"))
        Sql(Arregla_Sql("ALTER TABLE DIE ADD CCBDIE CHAR(10)"))

        'Diferencias cambio pago
        Sql(Arregla_Sql("ALTER TABLE CFP ADD DIFBAICFP DECIMAL"))
        Sql(Arregla_Sql("ALTER TABLE CFP ADD DIFIVACFP DECIMAL"))

        'Operaciones multiempresa en artículos
        Sql(Arregla_Sql("ALTER TABLE ART ADD OPEART INT"))

        'Agentes de aduanas
        Sql(Arregla_Sql("ALTER TABLE AGC ADD TXTAGC CHAR(50)"))
        Sql(Arregla_Sql("ALTER TABLE AGC ADD CLAAGC CHAR(1)"))
        Sql(Arregla_Sql("ALTER TABLE AGC ADD FECAGC DATE"))
        Sql(Arregla_Sql("ALTER TABLE AGC ADD RETAGC CHAR(1)"))

        'Agencias para cálculo de agentes
        Sql(Arregla_Sql("ALTER TABLE AGE ADD CALCOMAGE CHAR(1)"))

        ' MiVersion is updated before the table write, so the next step in the sequence computes
        ' its number from the new value.
        MiVersion = NueVer
        ' Replaces the X-marked value; the table shows a plain version only after all the
        ' statements above have been reached.
        Sql("UPDATE VERSION SET VER = '" + NueVer + "'")
        Abriendo.Text = "Nueva versión " + NueVer + " actualizada"
        Application.DoEvents()
    End Sub

    Sub Version_203_204()
        Dim NueVer As String

        Dim NueNum As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        NueVer = Mid(MiVersion, 1, 2) + Format(NueNum, "000")
        Sql("UPDATE VERSION SET VER = 'X" + MiVersion + "'")

        Depura("Actualizando versión " + MiVersion + " a " + NueVer + "(" + Glo_Catalogo + ")")

        Abriendo.Text = "(" + Glo_Catalogo + ") Actualizando versión " + MiVersion + " a " + NueVer + ". Espere..."
        Cursor.Current = Cursors.WaitCursor : Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        ' Five new ART columns, added one statement at a time in the same way as the other schema
        ' changes.
        Sql(Arregla_Sql("ALTER TABLE ART ADD DIAALQART INT"))
        Sql(Arregla_Sql("ALTER TABLE ART ADD ALQ1ART DECIMAL"))
        Sql(Arregla_Sql("ALTER TABLE ART ADD DIAALQ1ART INT"))
        Sql(Arregla_Sql("ALTER TABLE ART ADD ALQ2ART DECIMAL"))
        Sql(Arregla_Sql("ALTER TABLE ART ADD DIAALQ2ART INT"))

        'Facturación del cliente
        Sql(Arregla_Sql("ALTER TABLE CLI ADD CLIFACCLI INT"))

        MiVersion = NueVer
        Sql("UPDATE VERSION SET VER = '" + NueVer + "'")
        Abriendo.Text = "Nueva versión " + NueVer + " actualizada"
        Application.DoEvents()
    End Sub

    Sub Version_202_203()
        Dim NueVer As String

        Dim NueNum As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        NueVer = Mid(MiVersion, 1, 2) + Format(NueNum, "000")
        Sql("UPDATE VERSION SET VER = 'X" + MiVersion + "'")

        Depura("Actualizando versión " + MiVersion + " a " + NueVer + "(" + Glo_Catalogo + ")")

        Abriendo.Text = "(" + Glo_Catalogo + ") Actualizando versión " + MiVersion + " a " + NueVer + ". Espere..."
        Cursor.Current = Cursors.WaitCursor : Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        'Control de duplicados
        If SqlServer Then
            ' SQL Server's DROP INDEX takes the table.index form, while the other branch uses the
            ' index ON table form.
            Sql("DROP INDEX PDDET.[I_PDDET]")
        Else
            Sql("DROP INDEX I_PDDET ON PDDET")
        End If
        ' The index is recreated as UNIQUE over document, type, number and line, so new rows
        ' repeating all four values are rejected. If existing rows already repeat them, the index
        ' creation itself fails.
        Sql("CREATE UNIQUE INDEX I_PDDET ON PDDET(DOCPDDET, TIPPDDET, NUMPDDET, LINPDDET)")

        'Estado de accesos de C5TAB1
        Sql(Arregla_Sql("ALTER TABLE TC1 ADD ESTTC1 CHAR(1)"))

        'Horas de los documentyos
        Sql(Arregla_Sql("ALTER TABLE PDCAB ADD HORPDCAB DECIMAL"))

        'Referencia relacionada después de imputar
        Sql(Arregla_Sql("ALTER TABLE DF2 ADD DF1DF2 CHAR(15)"))
        ' Copies CODDF1 into the new DF1DF2 column wherever a DF1 row matches the DF2 row on DOC,
        ' TIP and CFA and its line number is below 20. DF2 rows with no such match are left
        ' unchanged.
        Sql("UPDATE DF2,DF1 SET DF1DF2 = CODDF1 WHERE DOCDF1 = DOCDF2 AND TIPDF1 = TIPDF2 AND CFADF1 = CFADF2 AND LINDF1 < 20")

        MiVersion = NueVer
        Sql("UPDATE VERSION SET VER = '" + NueVer + "'")
        Abriendo.Text = "Nueva versión " + NueVer + " actualizada"
        Application.DoEvents()
    End Sub

    Sub Version_201_202()
        Dim NueVer As String

        Dim NueNum As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        NueVer = Mid(MiVersion, 1, 2) + Format(NueNum, "000")
        Sql("UPDATE VERSION SET VER = 'X" + MiVersion + "'")

        Depura("Actualizando versión " + MiVersion + " a " + NueVer + "(" + Glo_Catalogo + ")")

        Abriendo.Text = "(" + Glo_Catalogo + ") Actualizando versión " + MiVersion + " a " + NueVer + ". Espere..."
        Cursor.Current = Cursors.WaitCursor : Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        'Corte de caja
        Sql(Arregla_Sql("ALTER TABLE CORTC ADD SERMOCORTC CHAR(20)"))
        Sql(Arregla_Sql("ALTER TABLE CORTC ADD PRE1CORTC CHAR(20)"))
        Sql(Arregla_Sql("ALTER TABLE CORTC ADD PRE2CORTC CHAR(20)"))
        Sql(Arregla_Sql("ALTER TABLE CORTC ADD PRE3CORTC CHAR(20)"))
        ' TOTCCORTC is added as INT, unlike the four CHAR(20) columns before it.
        Sql(Arregla_Sql("ALTER TABLE CORTC ADD TOTCCORTC INT"))


        MiVersion = NueVer
        Sql("UPDATE VERSION SET VER = '" + NueVer + "'")
        Abriendo.Text = "Nueva versión " + NueVer + " actualizada"
        Application.DoEvents()
    End Sub

    Sub Version_200_201()
        Dim NueVer As String

        Dim NueNum As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        NueVer = Mid(MiVersion, 1, 2) + Format(NueNum, "000")
        Sql("UPDATE VERSION SET VER = 'X" + MiVersion + "'")

        Depura("Actualizando versión " + MiVersion + " a " + NueVer + "(" + Glo_Catalogo + ")")

        Abriendo.Text = "(" + Glo_Catalogo + ") Actualizando versión " + MiVersion + " a " + NueVer + ". Espere..."
        Cursor.Current = Cursors.WaitCursor : Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        ' The only change in this step is a single four-character column on DORTM.
        Sql(Arregla_Sql("ALTER TABLE DORTM ADD COLDORTM CHAR(4)"))

        MiVersion = NueVer
        Sql("UPDATE VERSION SET VER = '" + NueVer + "'")
        Abriendo.Text = "Nueva versión " + NueVer + " actualizada"
        Application.DoEvents()
    End Sub
    Sub Version_199_200()
        Dim NueVer As String

        Dim NueNum As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        NueVer = Mid(MiVersion, 1, 2) + Format(NueNum, "000")
        Sql("UPDATE VERSION SET VER = 'X" + MiVersion + "'")

        Depura("Actualizando versión " + MiVersion + " a " + NueVer + "(" + Glo_Catalogo + ")")

        Abriendo.Text = "(" + Glo_Catalogo + ") Actualizando versión " + MiVersion + " a " + NueVer + ". Espere..."
        Cursor.Current = Cursors.WaitCursor : Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        'Cambio cmpos pedidos.
        Sql(Arregla_Sql("ALTER TABLE PDDIE DROP COLUMN VIAPDDIE"))
        Sql(Arregla_Sql("ALTER TABLE PDDIE DROP COLUMN IMPPDDIE"))
        Sql(Arregla_Sql("ALTER TABLE PDDIE DROP COLUMN JEFPDDIE"))
        Sql(Arregla_Sql("ALTER TABLE PDDIE DROP COLUMN FPRPDDIE"))
        Sql(Arregla_Sql("ALTER TABLE PDDIE DROP COLUMN FINPDDIE"))
        Sql(Arregla_Sql("ALTER TABLE PDDIE DROP COLUMN ESTPDDIE"))
        Sql(Arregla_Sql("ALTER TABLE PDDIE DROP COLUMN INIPDDIE"))
        Sql(Arregla_Sql("ALTER TABLE PDDIE DROP COLUMN EA1PDDIE"))
        Sql(Arregla_Sql("ALTER TABLE PDDIE DROP COLUMN EA2PDDIE"))
        Sql(Arregla_Sql("ALTER TABLE PDDIE DROP COLUMN TXTPDDIE"))
        Sql(Arregla_Sql("ALTER TABLE PDDIE DROP COLUMN PDDIEPDDIE"))
        ' Runs after the eleven drops, so PDDIE ends with DIEPDDIE in place of the removed
        ' columns, and the data held in those columns is gone.
        Sql(Arregla_Sql("ALTER TABLE PDDIE ADD DIEPDDIE CHAR(35)"))

        'Borrar LISTADOS
        Sql("DELETE FROM CFGLIS WHERE NOMCFGLIS LIKE 'ARM%'")
        ' Each LIKE pattern matches a name prefix, so every CFGLIS entry whose name starts with
        ' these letters is removed.
        Sql("DELETE FROM CFGLIS WHERE NOMCFGLIS LIKE 'BAL%'")
        Sql("DELETE FROM CFGLIS WHERE NOMCFGLIS LIKE 'EXT%'")
        Sql("DELETE FROM CFGLIS WHERE NOMCFGLIS LIKE 'DIA%'")
        Sql("DELETE FROM CFGLIS WHERE NOMCFGLIS LIKE 'MOV%'")
        Sql("DELETE FROM CFGLIS WHERE NOMCFGLIS LIKE 'REM%'")
        Sql("DELETE FROM CFGLIS WHERE NOMCFGLIS LIKE 'SYS%'")
        ' 'X%' removes every listing whose name begins with X, whatever follows.
        Sql("DELETE FROM CFGLIS WHERE NOMCFGLIS LIKE 'X%'")
        ' Only names beginning with Z followed by zero match; other names starting with Z are
        ' kept.
        Sql("DELETE FROM CFGLIS WHERE NOMCFGLIS LIKE 'Z0%'")

        MiVersion = NueVer
        Sql("UPDATE VERSION SET VER = '" + NueVer + "'")
        Abriendo.Text = "Nueva versión " + NueVer + " actualizada"
        Application.DoEvents()
    End Sub

    Sub Version_198_199()
        Dim NueVer As String

        Dim NueNum As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        NueVer = Mid(MiVersion, 1, 2) + Format(NueNum, "000")
        ' The same X-marking step as the other methods, so an interrupted upgrade from this
        ' version is visible in the VERSION table.
        Sql("UPDATE VERSION SET VER = 'X" + MiVersion + "'")

        Depura("Actualizando versión " + MiVersion + " a " + NueVer + "(" + Glo_Catalogo + ")")

        Abriendo.Text = "(" + Glo_Catalogo + ") Actualizando versión " + MiVersion + " a " + NueVer + ". Espere..."
        Cursor.Current = Cursors.WaitCursor : Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        'Amplio campo de configuracion de letra
        Sql(Arregla_Sql("ALTER TABLE PDART ALTER COLUMN SUBPDART CHAR(10)"))

        MiVersion = NueVer
        Sql("UPDATE VERSION SET VER = '" + NueVer + "'")
        Abriendo.Text = "Nueva versión " + NueVer + " actualizada"
        Application.DoEvents()
    End Sub


End Class
